/*
 * Discovers devices over UDP multicast on one local interface. Send lazily opens a socket bound to
 * the group port, joins the group, starts a background thread running Run, and then multicasts the
 * given bytes. Run parses each reply of the matching type into an Mgv101 and raises
 * MgvInfoReceived. Stop drops the membership and closes the socket, which ends the listener, and a
 * later Send opens a fresh socket and thread.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace MgvConfig.Classes
{
	public class MSocket
	{
		/// <summary>
		/// The first argument is the local interface address this instance listens on, and the
		/// second is the parsed device record.
		/// </summary>
		public delegate void MgvInfoReceivedHandler(IPAddress interfaceip, Mgv101 mgv101);

		private MgvInfoReceivedHandler MgvInfoReceivedEvent;

		private Socket udpSocket;
		private IPAddress localIp;
		private IPAddress groupIp;
		private int groupPort;
		private Thread listenThread;

		/// <summary>
		/// Handlers are added and removed without a lock: each pass combines with the current
		/// delegate and retries if another thread replaced the field in between.
		/// </summary>
		public event MgvInfoReceivedHandler MgvInfoReceived
		{
			add
			{
				MgvInfoReceivedHandler handler = MgvInfoReceivedEvent;
				MgvInfoReceivedHandler comparand;
				do
				{
					comparand = handler;
					handler = Interlocked.CompareExchange(ref MgvInfoReceivedEvent, (MgvInfoReceivedHandler)Delegate.Combine(comparand, value), comparand);
				}
				while (handler != comparand);
			}
			remove
			{
				MgvInfoReceivedHandler handler = MgvInfoReceivedEvent;
				MgvInfoReceivedHandler comparand;
				do
				{
					comparand = handler;
					handler = Interlocked.CompareExchange(ref MgvInfoReceivedEvent, (MgvInfoReceivedHandler)Delegate.Remove(comparand, value), comparand);
				}
				while (handler != comparand);
			}
		}

		public MSocket(IPAddress myip, IPAddress mcIp, int mcPort)
		{
			this.localIp = myip;
			this.groupIp = mcIp;
			this.groupPort = mcPort;
		}

		/// <summary>
		/// Lazily creates the socket and its listener thread on first use; later calls reuse them,
		/// and a failed setup closes the socket and leaves udpSocket null so the next call retries.
		/// </summary>
		private Socket Open()
		{
			if (udpSocket == null)
			{
				try
				{
					IPEndPoint localEnd = new IPEndPoint(this.localIp, this.groupPort);
					this.udpSocket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
					try
					{
						this.udpSocket.SetSocketOption(SocketOptionLevel.Udp, SocketOptionName.Debug, 1);
					}
					catch (SocketException) {} // Windows-only option (UDP_NOCHECKSUM): other platforms lack it
					// Lets other sockets bind the same port, so several instances can listen on
					// the group port.
					this.udpSocket.SetSocketOption(SocketOptionLevel.Socket,SocketOptionName.ReuseAddress, 1);
					this.udpSocket.SetSocketOption(SocketOptionLevel.IP,SocketOptionName.MulticastTimeToLive, 1); //ttl 1
					this.udpSocket.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastLoopback, 0); //disable loopback
					this.udpSocket.Bind(localEnd);
					// Membership is joined on localIp, so group traffic is received through that
					// interface.
					MulticastOption opt = new MulticastOption(this.groupIp, this.localIp);
					this.udpSocket.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.AddMembership, opt);

					// The thread gets the socket as its argument, so it keeps reading the socket
					// it started with even after Stop sets the field to null.
					listenThread = new Thread(Run);
					listenThread.Start(this.udpSocket);

					System.Console.WriteLine("Started reader on {0}",localEnd.ToString());
				}
				catch
				{
					// Closing on any failure releases the port binding before the exception is
					// rethrown.
					this.udpSocket?.Close();
					this.udpSocket = null;
					throw;
				}
			}

			return this.udpSocket;
		}

		public void Stop()
		{
			if (this.udpSocket == null)
			{
				return;
			}

			try
			{
				// Any failure to drop membership is ignored so that the socket is still closed.
				MulticastOption opt = new MulticastOption(this.groupIp);
				this.udpSocket.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.DropMembership, opt);
			}
			catch{}

			this.udpSocket.Close();
			this.udpSocket = null;
		}

		private void Run(object listenSocket)
		{
			// A full reply is 18 bytes: byte 1 is the id, bytes 2–5 the IP, 6–9 the mask, 10–15
			// the MAC, 16 the firmware version and 17 the hardware revision.
			byte[] data = new byte[18];
			int datalen = 0;
			Socket socket = (Socket)listenSocket;
			while (true) // the listener ends only when the socket is closed
			try
			{
				while (true)
				{ 
					datalen = socket.Receive(data);
					if (data[0] == 0x71) //msg type
					{
						string ip = String.Format("{0:d}.{1:d}.{2:d}.{3:d}",data[2],data[3],data[4],data[5]);
						string mask = String.Format("{0:d}.{1:d}.{2:d}.{3:d}",data[6],data[7],data[8],data[9]);
						if (MgvInfoReceivedEvent != null)
						{
							// Shorter replies report firmware version 0.0 and hardware revision 0.
							int FWVersionMajor = 0;
							int FWVersionMinor = 0;
							int HwRev = 0;
							if (datalen == 18)
							{ //only a full-length response carries firmware and hardware information
								// The high nibble is the major version and the low nibble the
								// minor, so 0x23 gives version 2.3.
								FWVersionMajor = (data[16] & 0xF0) >> 4;
								FWVersionMinor = (data[16] & 0x0F);
								HwRev = data[17];
							}
								
							Mgv101 mgvdata = new Mgv101
							{ 
									Id = data[1],
									Ip = IPAddress.Parse(ip),
									Mask = IPAddress.Parse(mask),
									lastupdate = DateTime.Now,
									Mac = new byte[] {data[10],data[11],data[12],data[13],data[14],data[15]},
									FirmwareVersion = new Version(FWVersionMajor,FWVersionMinor),
									HardwareRev = HwRev,
									socket = this
							};
							MgvInfoReceivedEvent(this.localIp,mgvdata);
						}
					}
				}
			}
			catch(ObjectDisposedException)
			{
				return; // the socket is closed
			}
			catch(Exception)
			{
				// A failed receive or a throwing handler loses only that datagram.
			}
		}
		
		public void Send(byte[] msg, int length)
		{
			// Opening on the first send starts the listener before the request goes out, so
			// replies to it can be received.
			Open();
			
			IPEndPoint groupEP = new IPEndPoint(groupIp, groupPort);
			this.udpSocket.SendTo(msg, length, SocketFlags.None, groupEP);
		}
		
	}
}
