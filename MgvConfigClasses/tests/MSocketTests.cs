using System;
using System.Collections.Concurrent;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using MgvConfig.Classes;
using MgvConfig.Example;
using Xunit;

namespace MgvConfig.Classes.Tests
{
	/// <summary>
	/// Drives MSocket on 127.0.0.1 with a UDP socket of the test's own in the device's place: it joins
	/// the group on 127.0.0.1 and answers MSocket at its address and port.
	/// </summary>
	public class MSocketTests : IDisposable
	{
		private static readonly IPAddress Local = IPAddress.Loopback;
		private static readonly IPAddress Group = IPAddress.Parse("239.255.71.1");
		/// <summary>
		/// Shared across instances: the first test uses 47101, the next 47102, so no two tests
		/// share a port.
		/// </summary>
		private static int nextPort = 47100;

		private readonly int port = Interlocked.Increment(ref nextPort);
		private readonly UdpClient device = new UdpClient();
		private readonly MSocket msocket;
		private readonly BlockingCollection<Tuple<IPAddress, Mgv101>> heard = new BlockingCollection<Tuple<IPAddress, Mgv101>>();

		public MSocketTests()
		{
			// Lets other sockets bind this port too; without it, MSocket's own socket on the port
			// may fail to open.
			device.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
			device.Client.Bind(new IPEndPoint(Group, port));
			device.JoinMulticastGroup(Group, Local);
			// Makes Receive in Discover throw after 2 s instead of hanging if MSocket sends
			// nothing.
			device.Client.ReceiveTimeout = 2000;
			msocket = new MSocket(Local, Group, port);
			msocket.MgvInfoReceived += (ip, mgv) => heard.Add(Tuple.Create(ip, mgv));
		}

		public void Dispose()
		{
			msocket.Stop();
			device.Close();
		}

		/// <summary>Sends the request through MSocket and returns where the device heard it from.</summary>
		private IPEndPoint Discover()
		{
			msocket.Send(new byte[] { 0x70 }, 1);
			IPEndPoint requester = null;
			Assert.Equal(new byte[] { 0x70 }, device.Receive(ref requester));
			return requester;
		}

		private static byte[] Announcement(int length, byte id, byte firmware)
		{
			// Layout: type, id, IP, mask, six MAC bytes, firmware, hardware rev. Resizing to 16
			// drops the last two bytes. Firmware 0x23 is expected to read as Version 2.3.
			byte[] data = { 0x71, id, 192, 168, 1, 20, 255, 255, 255, 0, 0x02, 0x4D, 0x47, 0x56, 0x01, 0x02, firmware, 7 };
			Array.Resize(ref data, length);
			return data;
		}

		private Mgv101 Next()
		{
			Tuple<IPAddress, Mgv101> one;
			// Waits up to 2 s for an event; the assertion fails if none arrives.
			Assert.True(heard.TryTake(out one, 2000), "no MgvInfoReceived");
			Assert.Equal(Local, one.Item1);
			return one.Item2;
		}

		private static string Printed(Action step)
		{
			TextWriter console = Console.Out;
			StringWriter printed = new StringWriter();
			Console.SetOut(printed);
			try
			{
				step();
			}
			finally
			{
				// Restoring in finally keeps later tests printing to the real console even when
				// step throws.
				Console.SetOut(console);
			}
			return printed.ToString();
		}

		[Fact]
		public void Send_opens_on_the_interface_once_and_sends_to_the_group()
		{
			string printed = Printed(() =>
			{
				Assert.Equal(new IPEndPoint(Local, port), Discover());
				Assert.Equal(new IPEndPoint(Local, port), Discover());
			});
			// Two sends but one start line: MSocket opens its reader only on the first Send.
			Assert.Equal("Started reader on 127.0.0.1:" + port + Environment.NewLine, printed);
		}

		[Fact]
		public void Announcement_raises_MgvInfoReceived_with_the_device()
		{
			IPEndPoint requester = Discover();
			DateTime before = DateTime.Now;
			device.Send(Announcement(18, 5, 0x23), 18, requester);

			Mgv101 mgv = Next();
			Assert.Equal(5, mgv.Id);
			Assert.Equal(IPAddress.Parse("192.168.1.20"), mgv.Ip);
			Assert.Equal(IPAddress.Parse("255.255.255.0"), mgv.Mask);
			Assert.Equal(new byte[] { 0x02, 0x4D, 0x47, 0x56, 0x01, 0x02 }, mgv.Mac);
			Assert.Equal(new Version(2, 3), mgv.FirmwareVersion);
			Assert.Equal(7, mgv.HardwareRev);
			Assert.InRange(mgv.lastupdate, before, DateTime.Now);
			Assert.Same(msocket, mgv.socket);
		}

		[Fact]
		public void Only_an_18_byte_announcement_sets_firmware_and_hardware_and_other_types_raise_nothing()
		{
			IPEndPoint requester = Discover();
			// A handler that throws loses the listener nothing.
			msocket.MgvInfoReceived += (ip, mgv) => { throw new InvalidOperationException(); };
			device.Send(Announcement(18, 1, 0x23), 18, requester);
			byte[] other = Announcement(18, 2, 0x23);
			// Type 0x70 raises no event, so the second Next sees id 3.
			other[0] = 0x70;
			device.Send(other, 18, requester);
			device.Send(Announcement(16, 3, 0x23), 16, requester);

			Assert.Equal(1, Next().Id);
			Mgv101 shorter = Next();
			Assert.Equal(3, shorter.Id);
			Assert.Equal(new Version(0, 0), shorter.FirmwareVersion);
			Assert.Equal(0, shorter.HardwareRev);
		}

		[Fact]
		public void Stop_closes_and_ends_the_listener_and_a_later_Send_opens_again()
		{
			Discover();
			// Reads the private listenThread by reflection so Join can check that Stop ends it
			// within 2 s.
			Thread listener = (Thread)typeof(MSocket).GetField("listenThread", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(msocket);
			msocket.Stop();
			Assert.True(listener.Join(2000), "the listener did not end");

			// A Send after Stop must open a new listener, or no event reaches Next.
			IPEndPoint requester = Discover();
			device.Send(Announcement(18, 9, 0x10), 18, requester);
			Assert.Equal(9, Next().Id);
		}

		[Fact]
		public void Example_prints_each_device_that_answers()
		{
			// Plays the device for Main: waits for its request and answers with id 4 while Main
			// sleeps.
			Task.Run(() =>
			{
				IPEndPoint requester = null;
				device.Receive(ref requester);
				device.Send(Announcement(18, 4, 0x23), 18, requester);
			});
			// Contains, not Equal, because MSocket also prints its start line.
			string printed = Printed(() => Assert.Equal(0, MgvExample.Main(new[] { "127.0.0.1", Group.ToString(), port.ToString() })));
			Assert.Contains("MGV101 via 127.0.0.1: id 4, IP 192.168.1.20, mask 255.255.255.0, MAC 02-4D-47-56-01-02, firmware 2.3, hardware rev 7" + Environment.NewLine, printed);
		}
	}
}
