using System;

namespace DalraDex
{
	/// <summary>
	/// The RF stick object of the PRO radio commands: the stick driver of STKCom2Dll with the radio
	/// packets of DOMCom2 (AES key, answer check). SendCmdPacket sends a packet that the caller has
	/// built (count byte first, see DOMCom2.Build_PRO_RFCommand) and returns the checked answer.
	/// </summary>
	public class DalraDexDll : STKCom2.STKCom2Dll
	{
		private DOMCom2 com2 = new DOMCom2();

		public string AESKey32
		{
			get { return com2.AESKey32; }
			set { com2.AESKey32 = value; }
		}

		/// <summary>
		/// Sends bSendData (SendDataSize bytes, byte 0 = count) and waits up to timeout ms for the
		/// lock's Phy-ACK and answer; SendViaWOR wakes the lock with a WOR burst first. The answer
		/// is checked with the sequence numbers the packet was built with and, split over several
		/// radio packets, put together: bRecvData[1] = status, [2] = data length, [3..] = the
		/// decrypted block (sequence number echo, data, CRC). dwRes: 0 or the stick's or check's
		/// error code.
		/// </summary>
		public bool SendCmdPacket(byte bDestAddr, byte[] bSendData, int SendDataSize, ref UInt32 dwRes,
								  byte[] bRecvData, int timeout, bool SendViaWOR, byte RFSequenceNr, int AESSequenceNr)
		{
			com2.RFSequenceNr = RFSequenceNr;
			com2.AESSequenceNr = AESSequenceNr;
			byte[] bRecvBuf = new byte[300];
			ushort wLength = (ushort)SendDataSize;
			if (SendViaWOR)
				dwRes = STK_sendWORBurstAndWait(0x10, 0x03, 1800, ref bSendData[0], wLength, (uint)timeout,
												ref bRecvBuf[0], true, RF_SetNextReceiveOk);
			else
				dwRes = STK_SetRFPacketAndSendAndWait(ref bSendData[0], wLength, (uint)timeout,
													  ref bRecvBuf[0], true, RF_SetNextReceiveOk);
			bRecvData[0] = 0;
			while (dwRes == 0)
			{
				if (!com2.Check_PRO_RFCmdAnswer(ReadSyncWordX(), bRecvBuf, bRecvData, ref dwRes))
					return false;
				byte SM = bRecvBuf[8];
				if (SM == 0x11 || SM == 0x22 || SM == 0x33)
					return true;
				// first or middle part: the next part follows the Phy-ACK
				Array.Clear(bRecvBuf, 0, bRecvBuf.Length);
				dwRes = STK_SetRFPacketAndSendAndWait(ref bAck[0], 3, (uint)timeout, ref bRecvBuf[0], false, RF_SetNextReceiveOk);
			}
			return false;
		}

		private byte[] bAck = new byte[] { 2, 0x10, 1 };
	}
}
