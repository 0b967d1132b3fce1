using System;
using System.Net;
using System.Threading;
using MgvConfig.Classes;

namespace MgvConfig.Example
{
	/// <summary>
	/// Sends one discovery request from an interface to a group and prints each MGV101 heard for
	/// three seconds.
	/// </summary>
	public static class MgvExample
	{
		// The example's own choice: nothing in MgvConfigClasses names the request's bytes.
		private static readonly byte[] Request = { 0x70 };

		public static int Main(string[] args)
		{
			if (args.Length != 3)
			{
				Console.Error.WriteLine("usage: MgvExample.exe INTERFACE GROUP PORT, e.g. MgvExample.exe 127.0.0.1 239.255.71.1 4711");
				return 2;
			}

			MSocket msocket = new MSocket(IPAddress.Parse(args[0]), IPAddress.Parse(args[1]), int.Parse(args[2]));
			msocket.MgvInfoReceived += (interfaceip, mgv) => Console.WriteLine(
				"MGV101 via {0}: id {1}, IP {2}, mask {3}, MAC {4}, firmware {5}, hardware rev {6}",
				interfaceip, mgv.Id, mgv.Ip, mgv.Mask, BitConverter.ToString(mgv.Mac), mgv.FirmwareVersion, mgv.HardwareRev);
			msocket.Send(Request, Request.Length);
			Thread.Sleep(3000);
			msocket.Stop();
			return 0;
		}
	}
}
