// Stand-in for one MGV101 device, which is not on these machines; it is not the device's firmware.
// It joins the group on one interface and answers each datagram heard there, other than an
// announcement, with one 18-byte 0x71 announcement, laid out as MSocket.Run reads it, sent to the
// requester's address and port. Several can run at once: each shares the group's port.
using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;

namespace MgvConfig.Stubs
{
	public static class Mgv101Stub
	{
		public static int Main(string[] args)
		{
			if (args.Length != 9)
			{
				Console.Error.WriteLine("usage: Mgv101Stub.exe INTERFACE GROUP PORT ID IP MASK MAC FIRMWARE HARDWAREREV");
				Console.Error.WriteLine("e.g.   Mgv101Stub.exe 127.0.0.1 239.255.71.1 4711 1 10.0.0.200 255.255.255.0 02:00:00:00:00:01 2.3 1");
				return 2;
			}

			Version firmware = Version.Parse(args[7]);
			byte[] announcement = new byte[] { 0x71, byte.Parse(args[3]) }
				.Concat(IPAddress.Parse(args[4]).GetAddressBytes())
				.Concat(IPAddress.Parse(args[5]).GetAddressBytes())
				.Concat(args[6].Split(':', '-').Select(b => Convert.ToByte(b, 16)))
				.Concat(new byte[] { (byte)(firmware.Major << 4 | firmware.Minor), byte.Parse(args[8]) })
				.ToArray();
			IPAddress iface = IPAddress.Parse(args[0]);
			IPAddress group = IPAddress.Parse(args[1]);
			int port = int.Parse(args[2]);
			UdpClient listener = new UdpClient();
			listener.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
			listener.Client.Bind(new IPEndPoint(group, port));
			listener.JoinMulticastGroup(group, iface);
			// A socket bound to the group address can't send, so replies leave from the interface.
			UdpClient sender = new UdpClient(new IPEndPoint(iface, 0));
			Console.WriteLine("MGV101 stand-in {0} listening on {1}:{2} via {3}", args[3], group, port, iface);

			while (true)
			{
				IPEndPoint requester = null;
				byte[] request = listener.Receive(ref requester);
				if (request.Length > 0 && request[0] == 0x71)
				{
					continue;
				}
				sender.Send(announcement, announcement.Length, requester);
				Console.WriteLine("answered {0}", requester);
			}
		}
	}
}
