using System;
using System.Net;

namespace MgvConfig.Classes
{
	/// <summary>
	/// One MGV101 as its announcement describes it; MSocket fills it for MgvInfoReceived.
	/// </summary>
	public class Mgv101
	{
		public byte Id { get; set; }
		public IPAddress Ip { get; set; }
		public IPAddress Mask { get; set; }
		public DateTime lastupdate { get; set; }
		public byte[] Mac { get; set; }
		public Version FirmwareVersion { get; set; }
		public int HardwareRev { get; set; }
		public MSocket socket { get; set; }
	}
}
