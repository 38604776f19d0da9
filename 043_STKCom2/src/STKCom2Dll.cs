using System;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

using System.Text;
using System.IO.Ports;
using System.Windows.Forms;

namespace STKCom2
{
	/// <summary>
	/// The native functions take no connection handle, so nothing in this class ties a native call
	/// to one instance; the fields only cache settings, flags and results.
	/// </summary>
	public class STKCom2Dll
	{

		/// <summary>
		/// Takes text of two hex digits per byte; Insert_CRC32 and Check_CRC32 build that text with
		/// hex0 and store the 32-bit result in a frame low byte first.
		/// </summary>
		[DllImport("vbntsvc5.dll", EntryPoint="CRC32", 
			   SetLastError=false, 
			   ExactSpelling=false)]
		public static extern int CRC32(string strHexString);


		#region STKCom Declarations

		/// <summary>
		/// Called once by the constructor with hWnd 0 and a null file name; as with every STKCom
		/// call here, a zero result means success and any other value is passed on as an error
		/// code.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_Init",
						 SetLastError = false,
						 ExactSpelling=false)]
		
		public static extern uint STK_Init(int hWnd, [MarshalAs(UnmanagedType.LPStr)]string szFileName);

		/// <summary>
		/// Called only from CleanUp, after the receive thread has been stopped.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_Exit",
						 SetLastError = false,
						 ExactSpelling=false)]
		
		public static extern uint STK_Exit();

		/// <summary>
		/// Every caller in this class passes 115200 baud, NOPARITY, 8 data bits and ONESTOPBIT.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_OpenVCP",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_OpenVCP([MarshalAs(UnmanagedType.LPStr)]string szPortName,
											uint dwBaudRate, 
											byte Parity, byte ByteSize, byte StopBits);

		[DllImport("STKCom.dll", EntryPoint = "STK_CloseVCP",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_CloseVCP();

		[DllImport("STKCom.dll", EntryPoint = "STK_WriteVCP",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_WriteVCP(ref byte pData0, uint dwLength);


		/// <summary>
		/// Each open sequence calls this right after STK_OpenVCP, and the probe sequences call it
		/// again once the test packet has been buffered.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_reset",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_reset();


		[DllImport("STKCom.dll", EntryPoint = "STK_getStateCC1101",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_getStateCC1101(ref byte bState);

		[DllImport("STKCom.dll", EntryPoint = "STK_setStateCC1101",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_setStateCC1101(byte bCommandStrobe);

		/// <summary>
		/// Both arguments are passed by ref; ReadSyncWord reads addresses 4 and 5 this way, and the
		/// receive thread reads address 0xF4.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_getRegisterCC1101",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_getRegisterCC1101(ref byte bRegAddress, ref byte bRegContent);

		[DllImport("STKCom.dll", EntryPoint = "STK_setRegisterCC1101",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_setRegisterCC1101(byte bRegAddress, byte bRegValue);

		[DllImport("STKCom.dll", EntryPoint = "STK_getAllRegistersCC1101",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_getAllRegistersCC1101(ref byte pRegisterDump0);

		/// <summary>
		/// Receives the address of element 0, so the callee sees the whole array; the callers here
		/// pass 47-byte arrays.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_setAllRegistersCC1101",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_setAllRegistersCC1101(ref byte pRegisterSet0);


		[DllImport("STKCom.dll", EntryPoint = "STK_setFIFOCC1101",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_setFIFOCC1101(ref byte pFIFOContent0, byte bLength);

		[DllImport("STKCom.dll", EntryPoint = "STK_sendPacketCC1101FIFO",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_sendPacketCC1101FIFO(); 

		/// <summary>
		/// SendRawPacket and SendPacketAnswer call this first and STK_sendPacketBuffer afterwards;
		/// a nonzero result here stops them before the second call.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_setNextRFPacket",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_setNextRFPacket(ref byte pData0, ushort wLength);

		[DllImport("STKCom.dll", EntryPoint = "STK_sendPacketBuffer",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_sendPacketBuffer();

		[DllImport("STKCom.dll", EntryPoint = "STK_startReceiveCC1101")]

		public static extern uint STK_startReceiveCC1101();

		/// <summary>
		/// Callers here always pass address 0x10, header 0x03 and packet count 1800.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_sendWORBurst")]

		public static extern uint STK_sendWORBurst(byte bAddress, byte bHeader, ushort wPacketCount, ref byte pData0, ushort wLength);

		/// <summary>
		/// Callers pass a 300-byte receive buffer; SendRawPacketWaitPhyAck and
		/// SendRawPacketWaitPhyAckAndData differ only in the timeout and the WaitForPhyAck flag
		/// they pass.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_sendWORBurstAndWait")]

		public static extern uint STK_sendWORBurstAndWait(byte bAddress, byte bHeader, ushort wPacketCount, ref byte pData0, ushort wLength, uint dwMilliseconds, ref byte pRecvData0, bool WaitForPhyAck, bool SetNextReceiveOk);


		/// <summary>
		/// Both callers pass 8 as the length, together with an 8-byte array.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_setPATABLECC1101",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_setPATABLECC1101(ref byte pData0, ushort wLength);

		[DllImport("STKCom.dll", EntryPoint = "STK_getPATABLECC1101",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_getPATABLECC1101(ref byte bRegContent0);


		/// <summary>
		/// GetFWVersion passes a 3-byte buffer and formats exactly those three bytes.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_getFWVersion",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_getFWVersion(ref byte pVersion0);

		/// <summary>
		/// GetProductionData passes a 16-byte buffer and decodes all 16 bytes.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_getProductionData",
						 SetLastError = false,
						 ExactSpelling = false)]

		public static extern uint STK_getProductionData(ref byte pData0);


		[DllImport("STKCom.dll", EntryPoint = "STK_AutoSetNextReceive",
						 SetLastError = false,
						 ExactSpelling = false)]
		public static extern uint STK_AutoSetNextReceive(bool AutoSetNextReceive);

		[DllImport("STKCom.dll", EntryPoint = "STK_GetAutoSetNextReceive",
						 SetLastError = false,
						 ExactSpelling = false)]
		public static extern uint STK_GetAutoSetNextReceive(ref bool AutoSetNextReceive);

		[DllImport("STKCom.dll", EntryPoint = "STK_WaitingForReturnData",
						 SetLastError = false,
						 ExactSpelling = false)]
		public static extern uint STK_WaitingForReturnData(bool WaitingForReturnData);

		[DllImport("STKCom.dll", EntryPoint = "STK_GetWaitingForReturnData",
						 SetLastError = false,
						 ExactSpelling = false)]
		public static extern uint STK_GetWaitingForReturnData(ref bool WaitingForReturnData);

		[DllImport("STKCom.dll", EntryPoint = "STK_BeepModeOn",
						 SetLastError = false,
						 ExactSpelling = false)]
		public static extern uint STK_BeepModeOn(bool BeepModeOn);

		[DllImport("STKCom.dll", EntryPoint = "STK_GetWaitingForSTX",
						 SetLastError = false,
						 ExactSpelling = false)]
		public static extern uint STK_GetWaitingForSTX(ref bool WaitingForSTX);

		[DllImport("STKCom.dll", EntryPoint = "STK_GetReceiveErrCnt",
						 SetLastError = false,
						 ExactSpelling = false)]
		public static extern uint STK_GetReceiveErrCnt(ref uint ReceiveErrCnt);

		/// <summary>
		/// Sends the packet and waits up to dwMilliseconds; the reply goes to pRecvData0, which the
		/// callers size at 300 bytes.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_SetRFPacketAndSendAndWait",
						 SetLastError = false,
						 ExactSpelling = false)]
		public static extern uint STK_SetRFPacketAndSendAndWait(ref byte pData0, ushort wLength, uint dwMilliseconds, ref byte pRecvData0, bool WaitForPhyAck, bool SetNextReceiveOk);

		/// <summary>
		/// Called once per loop pass by ReceiveThread with a 256-byte buffer; any nonzero result
		/// ends that thread.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_startReceiveAndWait",
						 SetLastError = false,
						 ExactSpelling = false)]
		public static extern uint STK_startReceiveAndWait(uint dwMilliseconds, ref byte pRecvData0);

		/// <summary>
		/// Exposed through CancelReceive; the native result is returned in dwRes unchanged.
		/// </summary>
		[DllImport("STKCom.dll", EntryPoint = "STK_CancelReceive",
						 SetLastError = false,
						 ExactSpelling = false)]
		public static extern uint STK_CancelReceive();


		#endregion STKCom Declarations

		#region Sonstige Declarations
		/// <summary>
		/// Passed boxed through Thread.Start and unboxed in ReceiveThread, so the thread works on
		/// its own copy of these three settings.
		/// </summary>
		struct ReceiveThreadParams
		{
			public UInt32 dwMilliseconds;
			public bool HandleReceivedPackets;
			public bool ReSendRecvData;
		}

		const byte NOPARITY = 0;
		const byte ONESTOPBIT = 0;

		/// <summary>
		/// Timeout used by SendRawPacketWaitPhyAck; SendRawPacketWaitPhyAckAndData takes the
		/// caller's timeout instead.
		/// </summary>
		const uint WAIT_PHY_ACK_TIMEOUT = 100;

		/// <summary>
		/// The 47-byte table loaded by FindPortNameAndOpenX and OpenPortNameX; its bytes at index 4
		/// and 5 (0xD3, 0x91) equal the default wSyncWord 0xD391, the same positions
		/// SetAllRegisterCC1101 reads as the sync word.
		/// </summary>
		readonly byte[] STK_CC1101_WRITE_REGISTERS_180k = new byte[] 
		{0x06, 0x2E, 0x00, 0x01, 0xD3, 0x91, 0xFF,
		 0xA4, 0x45, 0x00, 0x00, 0x0A, 0x00, 0x21,
		 0x65, 0x6A, 0x3C, 0xC6, 0x16, 0x32, 0xF8,
		 0x56, 0x07, 0x00, 0x18, 0x1D, 0x1C, 0x07,
		 0x05, 0xB3, 0x87, 0x6B, 0xF8, 0xB6, 0x17, 
		 0xEA, 0x2A, 0x00, 0x1F, 0x41, 0x00, 0x59, 
		 0x7F, 0x3F, 0x88, 0x31, 0x09};
		/// <summary>
		/// The 8-byte PA table loaded by the two probing open methods, always with length 8.
		/// </summary>
		readonly byte[] STK_CC1101_PATABLE8_3 = new byte[]
		{0x19, 0x23, 0x33, 0x27, 0x8F, 0x3C, 0x52, 0x8C};
		#endregion Sonstige Declarations

		/// <summary>
		/// Cached sync word, high byte first; written by ReadSyncWord, WriteSyncWord and
		/// SetAllRegisterCC1101, and copied low byte first into every SendPacketAnswer2 header.
		/// </summary>
		ushort wSyncWord = 0xD391;
		/// <summary>
		/// Set only by FindPortNameAndOpenX and OpenPortNameX after a successful probe, and cleared
		/// by CleanUp.
		/// </summary>
		string _PortName = "";
		string _RF_Settings = "115200,n,8,1";
		/// <summary>
		/// Filled by SendRawPacketWaitPhyAckAndData with reply bytes as characters; the RF_Input
		/// getter returns and empties it.
		/// </summary>
		System.Text.StringBuilder _RF_Input = new StringBuilder();
		/// <summary>
		/// Holds the last failing code from the RF_Output setter as 8 hex digits until
		/// RF_ResultHexErrNr8 is read.
		/// </summary>
		string _RF_ResultHexErrNr8 = "";

		System.Threading.Thread RecvThread;
		/// <summary>
		/// Non-null only after STK_Init succeeded and before CleanUp ran, so CleanUp uses it to
		/// skip a second teardown.
		/// </summary>
		Microsoft.VisualBasic.Devices.Clock VBClock; // macht nix, wird bloß auf nothing geprüft
		/// <summary>
		/// Timeout that the RF_Output setter passes to SendRawPacketWaitPhyAckAndData; it starts at
		/// 0.
		/// </summary>
		UInt32 _RF_WaitTimeout;
		/// <summary>
		/// When false, both send-and-wait methods return false without touching dwRes,
		/// ClipByteArrayData does nothing, and ReceiveThread only reports packets instead of
		/// answering them.
		/// </summary>
		bool _RFStickTest = false;
		bool _RF_SendWithWOR = false;
		/// <summary>
		/// Set only by OpenPortNameAndInit and cleared by ClosePortName; the probing open methods
		/// leave it unchanged.
		/// </summary>
		bool _RF_PortNameOpen = false;
		/// <summary>
		/// Passed as the SetNextReceiveOk argument to both native send-and-wait calls.
		/// </summary>
		bool _RF_SetNextReceiveOk = false;


		public STKCom2Dll()
		{
			if (VBClock != null) return;

			// The exception is built first and thrown after the if/else, so a failed STK_Init
			// leaves VBClock null and the caller gets no instance.
			Exception myex = null;
			if (STK_Init(0, null) != 0)
				myex = new Exception("Error initialising STKCom.dll");
			else
				VBClock = new Microsoft.VisualBasic.Devices.Clock();

			if (myex != null) throw (myex);

		}
		/// <summary>
		/// Stops the receive thread before calling STK_Exit, so the loop is no longer inside a
		/// native receive call when the library shuts down.
		/// </summary>
		public void CleanUp()
		{
			// Returns when init never succeeded or CleanUp already ran, so STK_Exit runs at most
			// once per instance.
			if (VBClock == null) return;

			if (RecvThread != null)
			{
				if (RecvThread.ThreadState != System.Threading.ThreadState.Stopped)
					RecvThread.Abort();
				RecvThread = null;
			}
			VBClock = null;

			STK_Exit();
			_PortName = "";
		}


		/// <summary>
		/// Returns false with code 0x03005002 and no native call unless the port was opened by
		/// OpenPortNameAndInit; after a close attempt the flag is cleared even when STK_CloseVCP
		/// fails.
		/// </summary>
		public bool ClosePortName(ref UInt32 dwRes)
		{
			if (!this._RF_PortNameOpen)
			{
				dwRes = 0x03005002;
				return false;
			}

			dwRes = STK_CloseVCP();
			this._RF_PortNameOpen = false;
			return dwRes == 0;
		}
		public bool PortNameOpen
		{
			get { return this._RF_PortNameOpen; }
			set { } // read only
		}

		/// <summary>
		/// Opens, resets, loads the register table, the PA table and then the sync word, waiting 4
		/// ms between native steps; a failure after the port opened closes it and leaves the native
		/// code in dwRes, and any exception yields 0x03005001.
		/// </summary>
		public bool OpenPortNameAndInit(string PortName, byte[] bRegValues47, byte[] bPATable8,
											 ref UInt32 dwRes, ushort SyncWord)
		{
			try
			{
				dwRes = STK_OpenVCP(PortName, 115200U, NOPARITY, 8, ONESTOPBIT);
				if (dwRes != 0)
					return false;

				System.Threading.Thread.Sleep(4);

				dwRes = STK_reset();
				if (dwRes != 0)
				{
					STK_CloseVCP();
					return false;
				}
				System.Threading.Thread.Sleep(4);

				dwRes = STK_setAllRegistersCC1101(ref bRegValues47[0]);
				if (dwRes != 0)
				{
					STK_CloseVCP();
					return false;
				}
				System.Threading.Thread.Sleep(4);

				dwRes = STK_setPATABLECC1101(ref bPATable8[0], 8);
				if (dwRes != 0)
				{
					STK_CloseVCP();
					return false;
				}

				// Runs after the full register table was loaded, so SyncWord replaces whatever
				// bytes 4 and 5 of bRegValues47 held.
				if (!this.WriteSyncWord(SyncWord, ref dwRes))
				{
					STK_CloseVCP();
					return false;
				}
			}
			catch (System.Exception myex)
			{
				String s;
				s = myex.Message;
				dwRes = 0x03005001;
				return false;
			}
			this._RF_PortNameOpen = true;
			return true;
		}



		/// <summary>
		/// Same scan as FindPortNameAndOpenX with no port excluded.
		/// </summary>
		public bool FindPortNameAndOpen(ref string PortName)
		{
			return this.FindPortNameAndOpenX(ref PortName, null);
		}

		/// <summary>
		/// Tries each serial port from the highest COM number down and keeps the first one on which
		/// the full open sequence and buffering the test packet succeed; the port stays open on
		/// success.
		/// </summary>
		public bool FindPortNameAndOpenX(ref string PortName, string[] PortNamesToExclude)
		{
			string[] sPortNames = SerialPort.GetPortNames();  // array("COM6", "COM3", "COM4")

			int max = sPortNames.Length;
			if (max < 1) return false;

			int j, k, l;
			bool suchen;

			// Test packet in the length-prefixed layout SendRawPacket builds: byte 0 counts the
			// two bytes after it.
			byte[] xByPacket = new byte[3];
			xByPacket[0] = 2; //min count
			xByPacket[1] = 125;// RF_ADR_GET_MODULE_DATA
			xByPacket[2] = 126;// RF_PROT_CMD_GET_MODULE_DATA

			byte[] COMNumber = new byte[sPortNames.Length];
			SerialPort VBSerialPort1 = new SerialPort();

			for (j = 0; j < sPortNames.Length; j++)
			{
				// Takes the text after the first three characters and cuts it to a byte, e.g.
				// "COM12" gives 12; text without leading digits gives 0.
				COMNumber[j] = (byte)Conversion.Val(sPortNames[j].Substring(3));
			}

			// Sorts the names by the numeric keys, not alphabetically: {"COM6","COM3","COM12"}
			// with keys {6,3,12} becomes {"COM3","COM6","COM12"}, so the loop below tries COM12
			// first.
			System.Array.Sort(COMNumber, sPortNames);

			if (PortNamesToExclude == null)
				l = 0;
			else
				l = PortNamesToExclude.Length;

			for (j = max; j > 0; j--)
			{
				PortName = sPortNames[j - 1];
				suchen = false;
				if (l > 0)
				{
					for (k = 0; k < l; k++)
					{
						// Exclusion uses exact, case-sensitive string equality, so "com3" does not
						// exclude "COM3".
						suchen = (PortName == PortNamesToExclude[k]);
						if (suchen)
							break;
					}
				}

				if (!suchen)
				{
					try
					{
						// Opening and closing through SerialPort first means a port that cannot be
						// opened throws here, and the catch moves on to the next port.
						VBSerialPort1.PortName = PortName; // set
						VBSerialPort1.Open();
						System.Threading.Thread.Sleep(10);
						VBSerialPort1.Close();
						System.Threading.Thread.Sleep(10);

						if (STK_OpenVCP(PortName, 115200, NOPARITY, 8, ONESTOPBIT) != 0)
							continue;

						System.Threading.Thread.Sleep(4);
						if (STK_reset() != 0)
						{
							STK_CloseVCP();
							continue;
						}
						System.Threading.Thread.Sleep(4);
						if (STK_setAllRegistersCC1101(
							 ref this.STK_CC1101_WRITE_REGISTERS_180k[0]) != 0)
						{
							STK_CloseVCP();
							continue;
						}
						System.Threading.Thread.Sleep(4);
						// Unlike the earlier steps, a failure here ends the whole scan with false,
						// and PortName keeps the name of this port instead of "COM?".
						if (STK_setPATABLECC1101(ref this.STK_CC1101_PATABLE8_3[0], 8) != 0)
						{
							STK_CloseVCP();
							return false;
						}

						System.Threading.Thread.Sleep(4);
						// TestPaket buffern
						if (STK_setNextRFPacket(ref xByPacket[0], 3) == 0)
						{
							STK_reset();
							_PortName = PortName;
							return true;
						}
						STK_CloseVCP();
					}
					catch (Exception myex)
					{
						String s;
						s = myex.Message;
					}
				}
			}
			// Reported when every port was excluded or failed.
			PortName = "COM?";
			return false;
		}//FindPortNameAndOpenX


		/// <summary>
		/// Runs the probe sequence of FindPortNameAndOpenX for one given port; any failed step or
		/// exception returns false, closing the virtual port when it had been opened by the failing
		/// step's sequence.
		/// </summary>
		public bool OpenPortNameX(string PortName)
		{
			byte[] xByPacket = new byte[3];
			xByPacket[0] = 2; //min count
			xByPacket[1] = 125;// RF_ADR_GET_MODULE_DATA
			xByPacket[2] = 126;// RF_PROT_CMD_GET_MODULE_DATA

			SerialPort VBSerialPort1 = new SerialPort();
			try
			{
				VBSerialPort1.PortName = PortName; // set
				VBSerialPort1.Open();
				System.Threading.Thread.Sleep(10);
				VBSerialPort1.Close();
				System.Threading.Thread.Sleep(10);

				if (STK_OpenVCP(PortName, 115200, NOPARITY, 8, ONESTOPBIT) != 0)
					return false;

				System.Threading.Thread.Sleep(4);
				if (STK_reset() != 0)
				{
					STK_CloseVCP();
					return false;
				}
				System.Threading.Thread.Sleep(4);
				if (STK_setAllRegistersCC1101(ref this.STK_CC1101_WRITE_REGISTERS_180k[0]) != 0)
				{
					STK_CloseVCP();
					return false;
				}
				System.Threading.Thread.Sleep(4);
				if (STK_setPATABLECC1101(ref this.STK_CC1101_PATABLE8_3[0], 8) != 0)
				{
					STK_CloseVCP();
					return false;
				}

				System.Threading.Thread.Sleep(4);
				// TestPaket buffern
				if (STK_setNextRFPacket(ref xByPacket[0], 3) == 0)
				{
					STK_reset();
					_PortName = PortName;
					return true;
				}
				STK_CloseVCP();
			}
			catch (Exception myex)
			{
				String s;
				s = myex.Message;
			}
			return false;
		}


		/// <summary>
		/// Formats the three version bytes as decimals, e.g. {1, 4, 12} gives "1.4.12".
		/// </summary>
		public bool GetFWVersion(ref string RFStickVersion)
		{
			byte[] FWVersion = new byte[3];
			if (STK_getFWVersion(ref FWVersion[0]) != 0)
				return false;

			RFStickVersion = string.Format("{0:D}.{1:D}.{2:D}", FWVersion[0], FWVersion[1], FWVersion[2]);
			return true;
		}

		/// <summary>
		/// Maps each production byte 0x30–0x3F to 0–15 and any other byte to 0xFF, then prints
		/// fields as hex: bytes '1','2' give "HW:1.2 - ", while an invalid byte prints as "FF".
		/// </summary>
		public bool GetProductionData(ref string RFStickProdData)
		{
			byte[] prodData = new byte[16];
			if (STK_getProductionData(ref prodData[0]) != 0)
				return false;

			for (byte i = 0; i < 16; i++)
			{
				if (prodData[i] < 0x30)
					prodData[i] = 0xFF;
				else if (prodData[i] > 0x3F)
					prodData[i] = 0xFF;
				else
					prodData[i] = (byte)(prodData[i] - 0x30);  // 0x30-0x3F -> 0x0-0xF
			}

			RFStickProdData = string.Format("HW:{0:X}.{1:X} - ", prodData[0], prodData[1]);
			RFStickProdData = RFStickProdData + string.Format("FW:{0:X}.{1:X} - ", prodData[2], prodData[3]);
			RFStickProdData = RFStickProdData + string.Format("YR:{0:X}{1:X} - ", prodData[4], prodData[5]);
			RFStickProdData = RFStickProdData + string.Format("KW:{0:X}{1:X} - ", prodData[6], prodData[7]);
			RFStickProdData = RFStickProdData + string.Format("NR:{0:X}{1:X} - ", prodData[8], prodData[9]);
			RFStickProdData = RFStickProdData + string.Format("SNR:{0:X}{1:X}{2:X}{3:X}{4:X}{5:X}", prodData[10], prodData[11], prodData[12], prodData[13], prodData[14], prodData[15]);
			return true;
		}


		public bool SetRegisterCC1101(byte bRegAddress, byte bRegValue, ref UInt32 dwRes)
		{
			dwRes = STK_setRegisterCC1101(bRegAddress, bRegValue);
			return dwRes == 0;
		}

		/// <summary>
		/// Resets the stick, loads the table, caches bytes 4 and 5 as the sync word and after 40 ms
		/// reads registers 4 and 5 back; e.g. bytes 0xD3, 0x91 must read back as 0xD391 or the call
		/// fails with 0x4000FFFF.
		/// </summary>
		public bool SetAllRegisterCC1101(byte[] bRegValues47, ref UInt32 dwRes)
		{
			dwRes = STK_reset();
			if (dwRes != 0)
				return false;
			System.Threading.Thread.Sleep(4);
			dwRes = STK_setAllRegistersCC1101(ref bRegValues47[0]);
			if (dwRes != 0)
				return false;

			this.wSyncWord = (ushort)(bRegValues47[4] * 0x100);
			this.wSyncWord += (ushort)bRegValues47[5];

			System.Threading.Thread.Sleep(40);
			ushort wChk = 0;
			// ReadSyncWord overwrites wSyncWord with the value read, so after a mismatch the cache
			// holds what the stick reports, not the table bytes.
			if (!this.ReadSyncWord(ref wChk, ref dwRes))
				return false;

			if (wChk != (ushort)(bRegValues47[4] * 0x100 + bRegValues47[5]))
			{
				dwRes = 0x4000FFFF;
				return false;
			}

			return true;
		}
		/// <summary>
		/// Always sends 8 bytes starting at bPATable8[0], whatever the array's length.
		/// </summary>
		public bool SetPATableCC1101(byte[] bPATable8, ref UInt32 dwRes)
		{
			dwRes = STK_setPATABLECC1101(ref bPATable8[0], 8);
			if (dwRes != 0)
				return false;

			return true;
		}



		#region helpers

		/// <summary>
		/// Zero-pads and keeps the rightmost Length digits: hex0(5, 2) is "05" and hex0(0x1A3, 2)
		/// is "A3"; Length below 1 counts as 1.
		/// </summary>
		string hex0(Int32 value, int Length)
		{
			if (Length < 1) Length = 1;
			string s = Microsoft.VisualBasic.Conversion.Hex(value);
			return Microsoft.VisualBasic.Strings.Right(new string('0', Length) + s, Length);
		}
		/// <summary>
		/// 1-based like the VB function; any exception, such as a Start below 1, yields "".
		/// </summary>
		string Mid(string str, int Start, int Length)
		{
			string ret = "";
			try
			{
				ret = Microsoft.VisualBasic.Strings.Mid(str, Start, Length);
			}
			catch (Exception myex)
			{
				String s;
				s = myex.Message;
			}
			return ret;
		}

		/// <summary>
		/// Zero-pads the decimal value to count digits: str0(7, 3) builds "0007" and takes 3
		/// characters from position 2, giving "007"; str0(1234, 3) gives "234".
		/// </summary>
		string str0(int v, int count)
		{
			string s;
			int Length;
			if (count < 1) count = 1;
			s = new string('0', count) + v.ToString();
			Length = s.Length;
			return Mid(s, Length - count + 1, count);
		}
		/// <summary>
		/// Parses up to two hex digits, e.g. "A3" gives 163; the result is masked to the low byte
		/// and any exception yields 0.
		/// </summary>
		byte valHexStrB(String bytestr)
		{
			Int32 ret = 0;
			try
			{
				ret = ((Int32)(Conversion.Val("&H" + bytestr)) & 0xFF);
			}
			catch (Exception myex)
			{
				String s;
				s = myex.Message;
			}
			return (byte)ret;
		}
		/// <summary>
		/// Check_CRC32 uses this to turn the stored 8 hex digits back into an Int32 for comparison
		/// with the CRC32 result; any exception yields 0.
		/// </summary>
		Int32 valHexStrI(string hexstr)
		{
			Int32 ret = 0;
			try
			{
				ret = (int)(Conversion.Val("&H" + hexstr));
			}
			catch
			{
			}

			return ret;
		}

		/// <summary>
		/// In test mode only, puts a timestamped hex dump on the clipboard: bValue[0] is the byte
		/// count, so the length byte plus that many bytes are written, e.g. {2, 0x01, 0x1F} gives
		/// "02 01 1F".
		/// </summary>
		void ClipByteArrayData(byte[] bValue)
		{
			if (!this.RFStickTest) return;

			int Count = bValue[0];
			// A zero first byte keeps Count at 0, so the data line stays empty instead of showing
			// the length byte.
			if (0 < Count) Count++;
			System.Text.StringBuilder myxstring = new System.Text.StringBuilder();
			string myxxstr = DateTime.Now.ToString() + "::" + str0(DateTime.Now.Millisecond, 3) + ": ";
			myxstring.Append(myxxstr);
			myxstring.AppendLine(Count + " Zeichen wurden empfangen");
			myxstring.Append(myxxstr);
			myxstring.Append("Data: ");
			for (int i = 0; i < Count; i++)
			{
				myxstring.Append(hex0(bValue[i], 2));
				// A space follows every byte except the last, since i equals bValue[0] only at i =
				// Count - 1.
				if (i < bValue[0])
					myxstring.Append(" ");
			}
			myxstring.AppendLine("");

			try
			{
				Clipboard.Clear();
				Clipboard.SetText(myxstring.ToString());
			}
			catch (System.Exception myex)
			{
				String s;
				s = myex.Message;
			}
		}

		#endregion helpers
		public bool RF_SetNextReceiveOk
		{
			get { return _RF_SetNextReceiveOk; }
			set { _RF_SetNextReceiveOk = value; }
		}

		public string RF_Settings
		{
			get { return this._RF_Settings; }
			set { }
		}

		/// <summary>
		/// Reading returns everything gathered so far and empties the buffer, so a second read
		/// right after returns "".
		/// </summary>
		public string RF_Input
		{
			get
			{
				string ret = _RF_Input.ToString();
				_RF_Input.Remove(0, _RF_Input.Length);
				return ret;
			}
			set { }
		}


		/// <summary>
		/// Negative values wrap when stored: -1 becomes a timeout of 4294967295 and reads back as
		/// -1.
		/// </summary>
		public int RF_WaitTimeout
		{
			set
			{
				_RF_WaitTimeout = (uint)value;
			}
			get { return (int)_RF_WaitTimeout; }
		}

		/// <summary>
		/// Read-and-clear: the getter returns the stored code and resets it to "".
		/// </summary>
		public string RF_ResultHexErrNr8
		{
			get
			{
				string OutputString = this._RF_ResultHexErrNr8;
				this._RF_ResultHexErrNr8 = "";
				return OutputString;
			}
			set
			{
				this._RF_ResultHexErrNr8 = value;
			}
		}

		public bool RF_SendWithWOR
		{
			set
			{
				this._RF_SendWithWOR = value;
			}
			get { return this._RF_SendWithWOR; }
		}


		/// <summary>
		/// Turns each character into one byte with Asc masked to 0xFF, e.g. "AB" gives {0x41,
		/// 0x42}, and sends it with wait; with RFStickTest off the send returns false without
		/// setting dwRes, so the stored code is "FFFFFFFF".
		/// </summary>
		public string RF_Output
		{

			set
			{
				string s = value;
				int i, Length = s.Length;
				byte[] RawData = new byte[Length];
				int strh = 1;
				for (i = 0; i < Length; i++)
				{
					RawData[i] = (byte)(Strings.Asc(Mid(s, strh++, 1)) & 0xFF);
				}
				UInt32 dwRes = 0xFFFFFFFF;
				if (!this.SendRawPacketWaitPhyAckAndData(RawData, RawData.Length, ref dwRes, _RF_WaitTimeout, this._RF_SendWithWOR))
				{
					this._RF_ResultHexErrNr8 = hex0((int)dwRes, 8);
				}

			}
			get { return ""; }
		}


		public string PortName
		{
			get { return this._PortName; }
			set { } //  read only
		}

		public bool RFStickTest
		{
			set
			{
				this._RFStickTest = value;
			}
			get { return this._RFStickTest; }
		}

		/// <summary>
		/// The native result is discarded.
		/// </summary>
		public void BeepModeOn(bool xbool)
		{
			STK_BeepModeOn(xbool);
		}

		/// <summary>
		/// Returns the cache without asking the stick.
		/// </summary>
		public ushort ReadSyncWordX()
		{
			return this.wSyncWord;
		}
		/// <summary>
		/// Reads register 4 as the high and register 5 as the low byte, e.g. 0xD3 and 0x91 give
		/// 0xD391; the cache changes only when both reads succeed.
		/// </summary>
		public bool ReadSyncWord(ref ushort SyncWord, ref UInt32 dwRes)
		{
			byte regAdr = 4;
			byte regValueH = 0xFF;
			dwRes = STK_getRegisterCC1101(ref regAdr, ref regValueH);
			if (dwRes != 0)
				return false;

			regAdr = 5;
			byte regValueL = 0xFF;
			dwRes = STK_getRegisterCC1101(ref regAdr, ref regValueL);
			if (dwRes != 0)
				return false;

			SyncWord = regValueH;
			SyncWord <<= 8;
			SyncWord += regValueL;
			this.wSyncWord = SyncWord;
			return true;
		}

		/// <summary>
		/// Splits e.g. 0xD391 into 0xD3 for register 4 and 0x91 for register 5; if the second write
		/// fails, register 4 is already changed while the cache keeps its old value.
		/// </summary>
		public bool WriteSyncWord(ushort SyncWord, ref UInt32 dwRes)
		{
			byte regAdr = 4;
			byte regValueH = (byte)((SyncWord >> 8) & 0xFF);  // hi
			dwRes = STK_setRegisterCC1101(regAdr, regValueH);
			if (dwRes != 0)
				return false;

			regAdr = 5;
			byte regValueL = (byte)(SyncWord & 0xFF);  // low
			dwRes = STK_setRegisterCC1101(regAdr, regValueL);
			if (dwRes != 0)
				return false;

			this.wSyncWord = SyncWord;
			return true;
		}


		/// <summary>
		/// Test mode only; sends with WaitForPhyAck false and then accepts the reply only when
		/// CheckForPhyAck finds a phy-ack from bSendData[3], so Length must be at least 4.
		/// </summary>
		public bool SendRawPacketWaitPhyAck(byte[] bSendData, int Length, ref UInt32 dwRes, bool SendViaWOR)
		{
			if (!this._RFStickTest) return false;

			// Prefixes the length byte: bSendData {0x10, 0x03, 0x05, 0x22} with Length 4 gives {4,
			// 0x10, 0x03, 0x05, 0x22} and wLength 5; lengths above 255 wrap in byte 0 only.
			byte[] xbyte = new byte[Length + 1];  // 0.Zeichen
			Array.Copy(bSendData, 0, xbyte, 1, Length);
			xbyte[0] = (byte)(Length & 0xFF); //set controllbyte=length=Control_ChrCount

			byte[] RecvData = new byte[300];

			UInt16 wLength = (UInt16)(Length + 1) ;
			bool xpara = false;
			if (SendViaWOR)
				dwRes = STK_sendWORBurstAndWait(0x10, 0x03, 1800, ref xbyte[0], wLength, WAIT_PHY_ACK_TIMEOUT, ref RecvData[0], xpara, this._RF_SetNextReceiveOk);
			else
				dwRes = STK_SetRFPacketAndSendAndWait(ref xbyte[0], wLength, WAIT_PHY_ACK_TIMEOUT, ref RecvData[0], xpara, this._RF_SetNextReceiveOk);

			// xbyte[4] is bSendData[3], the address the acknowledging reply must carry in its byte
			// 1.
			byte RecvPhyID = xbyte[4];
			this.CheckForPhyAck(RecvData, RecvPhyID, ref dwRes);
			return dwRes == 0;
		}

		/// <summary>
		/// Test mode only; sends and waits for a data reply, appends the reply to _RF_Input and,
		/// when the reply's control byte has bit 2 clear, answers it with a phy-ack to xbyte[4].
		/// </summary>
		public bool SendRawPacketWaitPhyAckAndData(byte[] bSendData, int Length, 
								ref UInt32 dwRes, UInt32 WaitTimeout, bool SendViaWOR)
		{
			if (!this._RFStickTest) return false;

			byte[] xbyte = new byte[Length + 1];  // 0.Zeichen
			Array.Copy(bSendData, 0, xbyte, 1, Length);
			xbyte[0] = (byte)(Length & 0xFF); //set controllbyte=length=Control_ChrCount

			byte[] RecvData = new byte[300];
			UInt16 wLength = (UInt16)(Length + 1) ;
			bool xpara = true;  // Waiting for received Phy-Ack
			// Bit 2 of the send control byte (bSendData[1]) turns the phy-ack wait off, e.g. 0x04
			// passes WaitForPhyAck false.
			if ((xbyte[2] & 4) == 4)
				xpara = false;  // Waiting for not received Phy-Ack

			if (SendViaWOR)
				dwRes = STK_sendWORBurstAndWait(0x10, 0x03, 1800, ref xbyte[0], wLength, 
								WaitTimeout, ref RecvData[0], xpara, 
								_RF_SetNextReceiveOk);
			else
				dwRes = STK_SetRFPacketAndSendAndWait(ref xbyte[0], wLength, WaitTimeout, ref RecvData[0], xpara, _RF_SetNextReceiveOk);

			if (dwRes != 0)
				return false;

			int i, max;
			max = RecvData[0];
			// The reply's length byte is stored too, followed by RecvData[1] to RecvData[max]; max
			// is at most 255, inside the 300-byte buffer.
			this._RF_Input.Append(Strings.Chr(RecvData[0]));
			for (i = 1; i <= max; i++)  //  for ReceivedData
				this._RF_Input.Append(Strings.Chr(RecvData[i]));

			if (!((RecvData[2] & 4) == 4))
			{
				// Senden des Phy-Acks
				byte DestAddr = xbyte[4];
				// A failed ack makes the call fail with SendPacketAnswer's code, which carries
				// 0xA000 or 0xB000 OR'ed in.
				SendPhyAck(DestAddr, ref dwRes, false);
				if (dwRes != 0)
					return false;
			}

			return true;
		}

		/// <summary>
		/// Sends without waiting and without the test-mode check; the same length prefix is added,
		/// and without WOR the packet is buffered and then sent, stopping after a failed buffering
		/// step.
		/// </summary>
		public bool SendRawPacket(byte[] bSendData, int Length, ref UInt32 dwRes, bool SendViaWOR)
		{
			byte[] xbyte = new byte[Length + 1];  // 0.Zeichen
			Array.Copy(bSendData, 0, xbyte, 1, Length);
			xbyte[0] = (byte)(Length & 0xFF); //set controllbyte=length=Control_ChrCount

			UInt16 wLength = (UInt16)(Length + 1) ;

			if (SendViaWOR)
				dwRes = STK_sendWORBurst(0x10, 0x03, 1800, ref xbyte[0], wLength);
			else
			{
				dwRes = STK_setNextRFPacket(ref xbyte[0], wLength);
				if (dwRes != 0)
					return false;
				dwRes = STK_sendPacketBuffer();
			}

			if (dwRes != 0) return false;

			return true;
		}


		/// <summary>
		/// Sends bSendData as given, so byte 0 must already hold its length; a buffering failure
		/// returns the code OR 0xA000 with no event, and after a send attempt DataSend gets the raw
		/// code before OR 0xB000 is applied, e.g. 5 becomes 0xB005.
		/// </summary>
		bool SendPacketAnswer(byte[] bSendData, ref UInt32 dwRes)
		{
			UInt16 wLength = (UInt16)bSendData.Length;
			dwRes = STK_setNextRFPacket(ref bSendData[0], wLength);
			if (dwRes != 0)
			{
				dwRes |= 0xA000;
				return false;
			}
			dwRes = STK_sendPacketBuffer();
			bool bTmp = (dwRes == 0);
			if (DataSend != null) DataSend(dwRes, bSendData);
			if (bTmp) return true;
			dwRes |= 0xB000;
			return false;
		}


		/// <summary>
		/// Puts a dOfs-byte header in front of bSendData without its count byte: with dOfs 7 and a
		/// 10-byte reply, bytes 1..9 land at 8..16 of a 17-byte packet whose byte 0 becomes 16;
		/// dOfs must be at least 7 since header bytes up to index 7 are written.
		/// </summary>
		bool SendPacketAnswer2(int dOfs, byte RFSequenceNo, byte[] bSendData, ref UInt32 dwRes)
		{
			UInt16 wLength = (UInt16)bSendData.Length;
			byte[] xData = new byte[dOfs + wLength];
			Array.Copy(bSendData, 1, xData, dOfs + 1, wLength - 1);

			xData[0] = (byte)((xData.Length - 1) & 0xFF);  //  Phylen
			xData[1] = 0x80; // dstPhyAddr
			xData[2] = 0xC0; // PhyCtrl -> Bit0and1: 0 = data, 1 = phy-ack, 2 = phy-nak, 3 = reserved 

			xData[3] = (byte)RFSequenceNo; // PhyID
			xData[4] = 0x30; // LogicControl
			xData[5] = (byte)(this.wSyncWord & 0xFF);  // SyncWordKeyLow
			xData[6] = (byte)((this.wSyncWord >> 8) & 0xFF);  // SyncWordKeyHigh
			xData[7] = 0; // MessageCounter

			// The length passed is the whole packet including byte 0, 17 in the example above.
			dwRes = STK_setNextRFPacket(ref xData[0], (UInt16)(dOfs + wLength));
			if (dwRes != 0)
			{
				dwRes |= 0xA000;
				return false;
			}
			dwRes = STK_sendPacketBuffer();
			bool bTmp = (dwRes == 0);
			if (DataSend != null) DataSend(dwRes, xData);
			if (bTmp) return true;
			dwRes |= 0xB000;
			return false;
		}//SendPacketAnswer2

		/// <summary>
		/// Builds the 3-byte packet {2, SourceAddr, 1}, optionally after an 8 ms pause, and sends
		/// it through SendPacketAnswer.
		/// </summary>
		bool SendPhyAck(byte SourceAddr, ref UInt32 dwRes, bool SleepBefore)
		{
			if (SleepBefore)
				System.Threading.Thread.Sleep(8);

			byte[] xByPacket = new byte[3];
			xByPacket[0] = 2; //min count
			xByPacket[1] = SourceAddr;
			xByPacket[2] = 1; // Phy-ACK

			dwRes = 0;
			return SendPacketAnswer(xByPacket, ref dwRes);
		}//SendPhyAck

		bool SendPhyNAck(bool SleepBefore)
		{
			if (SleepBefore)
				System.Threading.Thread.Sleep(8);

			byte[] xByPacket = new byte[3];
			xByPacket[0] = 2; //min count
			xByPacket[1] = 0x20;
			xByPacket[2] = 0xC2;
			UInt32 dwRes = 0;
			return SendPacketAnswer(xByPacket, ref dwRes);
		}//SendPhyNAck

		/// <summary>
		/// The native return code is discarded; the count starts at 0 before the call.
		/// </summary>
		public UInt32 GetReceiveErrCnt()
		{
			UInt32 ReceiveErrCnt = 0;
			STK_GetReceiveErrCnt(ref ReceiveErrCnt);
			return ReceiveErrCnt;
		}

		/// <summary>
		/// Leaves dwRes as it is when the reply is {2, SourceAddr, x} with the low two bits of x
		/// equal to 1; otherwise it dumps the buffer in test mode and, unless dwRes already held an
		/// error, sets 0x3000FF00 OR the address, e.g. 0x3000FF22 for 0x22.
		/// </summary>
		void CheckForPhyAck(byte[] bRecvBuf, byte SourceAddr, ref UInt32 dwRes)
		{
			if (dwRes != 0)
			{
				ClipByteArrayData(bRecvBuf);
				return;
			}

			// Nicht der geforderte Phy-ACK
			if ((bRecvBuf[0] != 2) || (bRecvBuf[1] != SourceAddr) || ((bRecvBuf[2] & 3) != 1))
			{
				ClipByteArrayData(bRecvBuf); // move data to clipboard
				dwRes = 0x3000FF00u | SourceAddr;
				return;
			}
		}//CheckForPhyAck

		/// <summary>
		/// dlgLen is the frame's count byte and bValue holds dlgLen + 1 bytes; the CRC covers
		/// indexes 2 to dlgLen - 5 and is written low byte first to dlgLen - 4 to dlgLen - 1, e.g.
		/// count 9 covers 2..4 and fills 5..8, leaving index 9 for the terminator.
		/// </summary>
		void Insert_CRC32(ref byte[] bValue, int dlgLen)
		{
			string sTmp = "";
			int i;
			int l = dlgLen - 5;  // CRC32-Counter ohne STX
			for (i = 2; i <= l; i++)
				sTmp += hex0(bValue[i], 2);

			Int32 dwTmp = CRC32(sTmp);
			sTmp = hex0(dwTmp, 8);

			l = dlgLen - 4;  // CRC32-Counter mit STX
			// Mid(sTmp, 7, 2) is the lowest byte of the 8-digit hex: CRC 0x12345678 is stored as
			// 0x78, 0x56, 0x34, 0x12.
			bValue[l++] = valHexStrB(Mid(sTmp, 7, 2));
			bValue[l++] = valHexStrB(Mid(sTmp, 5, 2));
			bValue[l++] = valHexStrB(Mid(sTmp, 3, 2));
			bValue[l] = valHexStrB(Mid(sTmp, 1, 2));
		} //Insert_CRC32


		/// <summary>
		/// Mirror of Insert_CRC32 for a frame that starts at ofs: with ofs 7 and dlgLen 8 the CRC
		/// covers indexes 9..10 and is compared with the low-byte-first value at 11..14.
		/// </summary>
		bool Check_CRC32(int ofs, byte[] bValue, int dlgLen)
		{
			string sTmp = "";
			int i;
			int l = ofs + (dlgLen - 5);  // CRC32-Counter ohne STX
			for (i = ofs + 2; i <= l; i++)
				sTmp += hex0(bValue[i], 2);

			Int32 dwTmp = CRC32(sTmp);


			l += 4;  // CRC32-Counter mit STX
			// Reads from the highest index down so sTmp holds the stored CRC as big-endian hex,
			// the form valHexStrI parses.
			sTmp = hex0(bValue[l--], 2);
			sTmp += hex0(bValue[l--], 2);
			sTmp += hex0(bValue[l--], 2);
			sTmp += hex0(bValue[l], 2);
			if (valHexStrI(sTmp) == dwTmp)
				return true;
			return false;
		} //Check_CRC32

		/// <summary>
		/// Reads the byte as signed, halves it with truncation toward zero, subtracts 72 and
		/// returns the negation as a byte: 0x80 gives -64 - 72 = -136, returned as 136; 32 gives
		/// 56; 255 gives 72.
		/// </summary>
		byte VALROMEX_CC1100_CalcRssiValueDbm(byte RSSI_dec)
		{
			int res;
			if (RSSI_dec >= 128)
				res = (((RSSI_dec - 256) / 2) - 72);
			else
				res = ((RSSI_dec / 2) - 72);

			return (byte)((res * (-1)) & 0xFF);  // RSSI_dBm;
		}


		/// <summary>
		/// Loops until a native receive fails; each packet raises DataReceived, and in test mode
		/// with HandleReceivedPackets set it is acknowledged and, with ReSendRecvData, answered or
		/// echoed.
		/// </summary>
		void ReceiveThread(object xpara)
		{
			ReceiveThreadParams Para = (ReceiveThreadParams)xpara;
			UInt32 dwMilliseconds = Para.dwMilliseconds;
			bool HandleReceivedPackets = Para.HandleReceivedPackets;
			bool ReSendRecvData = Para.ReSendRecvData;

			byte[] TmpDataArr = new byte[256];
			byte[] TmpDataArr2 = new byte[256];
			UInt32 dwRes;
			byte src_phyid = 0;
			byte Seq_No = 0;

			while (true)
			{
				Array.Clear(TmpDataArr, 0, TmpDataArr.Length);
				Array.Clear(TmpDataArr2, 0, TmpDataArr.Length);
				// Never changed below, so DataReceived's second argument is always 0xFF from this
				// loop.
				byte RSSI_Byte = 0xFF;
				dwRes = 0;
				dwRes = STK_startReceiveAndWait(dwMilliseconds, ref TmpDataArr[0]);

				// The failure is reported once and the thread ends; StartReceiveThread made sure
				// DataReceived had a handler.
				if (dwRes != 0)
				{
					DataReceived(dwRes, RSSI_Byte, HandleReceivedPackets, TmpDataArr, TmpDataArr2);
					return;
				}

				// With test mode off, successful packets raise DataReceived only when
				// HandleReceivedPackets is false, and nothing is answered.
				if (this._RFStickTest)
				{
					DataReceived(dwRes, RSSI_Byte, HandleReceivedPackets, TmpDataArr, TmpDataArr2); // bytes received

					if (HandleReceivedPackets)
					{
						byte SrcPhyID = TmpDataArr[4];
						// Seven-byte frames whose byte 1 is 0x20 or 0x80 get no phy-ack; SrcPhyID
						// 0x3F records that, so the 10 ms pause below is skipped for them.
						if (TmpDataArr[0] == 7 && (TmpDataArr[1] == 0x20 || TmpDataArr[1] == 0x80))
						{
							SrcPhyID = 0x3F;
							System.Threading.Thread.Sleep(2);  // TTel wartet ca. 5-10 ms, bis es sendet!

							dwRes = 0;
						}
						else
							SendPhyAck(SrcPhyID, ref dwRes, true);

						if (ReSendRecvData)
						{
							if (dwRes == 0)
							{
								int RecvBufCnt = TmpDataArr[0];
								if (RecvBufCnt > 0)
								{
									if (SrcPhyID != 0x3F)
										System.Threading.Thread.Sleep(10);  // erst wenn ungleich 3F

									// Copies the length byte plus RecvBufCnt payload bytes.
									byte[] SendRxBuf = new byte[RecvBufCnt + 1];  // 0 based
									for (int i = 0, loopTo4 = RecvBufCnt; i <= loopTo4; i++)
										SendRxBuf[i] = TmpDataArr[i];

									bool bTmp = true;
									bool bAntwCmd = false;
									// k is the 7-byte header length; RecvBufCnt becomes the number
									// of bytes after it, e.g. a length byte of 15 leaves 8.
									Byte k = 7;
									RecvBufCnt = RecvBufCnt - k;
									// Header-only frames are answered with RSSI only when byte 1
									// is 0x20 or 0x80 and both byte 3 and byte 5 differ from the
									// last remembered values; any other frame is echoed back
									// unchanged.
									if (RecvBufCnt == 0)
									{
										bAntwCmd = ((SendRxBuf[1] == 0x20) || (SendRxBuf[1] == 0x80));  // Nur kurze RX-Pakete
										if (bAntwCmd)
										{
											// src_phyid is updated as soon as byte 3 differs, even
											// when the byte 5 check then fails and the frame is
											// echoed.
											bAntwCmd = (SendRxBuf[3] != src_phyid);
											if (bAntwCmd)
												src_phyid = SendRxBuf[3];
										}
										if (bAntwCmd)
										{
											bAntwCmd = (SendRxBuf[5] != Seq_No);
											if (bAntwCmd)
												Seq_No = SendRxBuf[5];
										}
										if (!bAntwCmd)
										{
											dwRes = 0;
											SendPacketAnswer(SendRxBuf, ref dwRes);
										}
										else
										{
											// The answer is {8, 0x30, raw register value, byte 3,
											// converted RSSI, bytes 4..7}, i.e. 8 bytes after the
											// length byte.
											byte CC1190_RSSI_reg = 0x00;
											byte CC1190_RSSI_reg_addr = 0xF4;

											dwRes = STK_getRegisterCC1101(ref CC1190_RSSI_reg_addr, ref CC1190_RSSI_reg);
											if (dwRes == 0)
											{
												byte RSSI = VALROMEX_CC1100_CalcRssiValueDbm(CC1190_RSSI_reg);
												byte[] answer = {8,0x30, CC1190_RSSI_reg, SendRxBuf[3], RSSI, SendRxBuf[4], 
																					SendRxBuf[5], SendRxBuf[6], SendRxBuf[7]};

												SendPacketAnswer(answer, ref dwRes);
											}
										}
									}
									else
									{
										// A longer frame gets a built answer only with at least 8
										// bytes after the header, byte 1 0x30, a data frame (low
										// control bits 0), a new byte 3 and byte 4 equal to 128;
										// otherwise it is echoed.
										bAntwCmd = (RecvBufCnt >= 8);
										//  0x30 - Programmiermodus++, wird beim Automatiktests verwendet
										if (bAntwCmd)
											bAntwCmd = (SendRxBuf[1] == 0x30);
										if (bAntwCmd)
											bAntwCmd = ((SendRxBuf[2] & 3) == 0);  // Datenpaket
										if (bAntwCmd)
										{
											bAntwCmd = SendRxBuf[3] != src_phyid;
											if (bAntwCmd)
												src_phyid = SendRxBuf[3];
										}
										if (bAntwCmd)
											bAntwCmd = (128 == SendRxBuf[4]);

										if (!bAntwCmd)
										{
											dwRes = 0;
											SendPacketAnswer(SendRxBuf, ref dwRes);
										}
										else
										{
											// The first byte after the header must be 65; the
											// command letter follows at k + 2, and the payload
											// length selects which letters are accepted.
											if (65 == SendRxBuf[0 + k + 1])
											{
												byte count;
												// With 8 bytes after the header the terminator 13
												// must be the last one, at k + 8; a missing
												// terminator leaves bTmp true, so the frame is
												// echoed.
												if (RecvBufCnt == 8)
												{
													if (SendRxBuf[0 + k + 8] == 13) // StKwCl.EOTU8
													{
														char ch2 = (char)SendRxBuf[k + 2];
														switch (ch2)
														{
															case 'B':
															case 'T':
																// Any CRC mismatch, unknown letter or completed
																// answer clears bTmp, so only missing terminators or
																// a first byte other than 65 lead to an echo.
																if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
																{
																	bTmp = false;
																	break;
																}

																// Answer layout [9, 0x61, letter, 1, 0, CRC×4, 13]:
																// CRC over indexes 2..4, stored at 5..8.
																count = 9;  // StKwCl.AMsgHeader.ResCmd_ByteCnt
																byte[] TmpValue = new byte[count + 1];
																TmpValue[0] = count;
																TmpValue[1] = 0x61;  // CMD_0
																TmpValue[2] = SendRxBuf[k + 2];  // CMD_1
																TmpValue[3] = 1;  // Anzahl Bytes Daten
																TmpValue[4] = 0; // Data

																Insert_CRC32(ref TmpValue, count);
																TmpValue[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue, ref dwRes);

																bTmp = false;
																break;
															case 'E': // ST8 Abfrage mit Errorbyte
																if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
																{
																	bTmp = false;
																	break;
																}

																// Layout [11, 0x61, letter, 3, 0, 3, 0x84, CRC×4,
																// 13]: CRC over 2..6, stored at 7..10.
																count = 11;  // StKwCl.EErrResCmd_ByteCnt
																byte[] TmpValue2 = new byte[count + 1];
																TmpValue2[0] = count;
																TmpValue2[1] = 0x61;
																TmpValue2[2] = SendRxBuf[k + 2];
																TmpValue2[3] = 3;
																TmpValue2[4] = 0x00;  // StKwCl.Err_NoErr_C
																TmpValue2[5] = 3; // StKwCl.MsgErrorNr.E_sU8
																TmpValue2[6] = 0x84;
																Insert_CRC32(ref TmpValue2, count);
																TmpValue2[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue2, ref dwRes);

																bTmp = false;
																break;
															case 'L': // ST8 init histerese
																if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
																{
																	bTmp = false;
																	break;
																}

																// Data bytes 4..11 are 0, 1, 2, … 7, so the CRC
																// covers 2..11 and sits at 12..15 before the
																// terminator at 16.
																count = 16;
																byte[] TmpValue3 = new byte[count + 1];
																TmpValue3[0] = count;
																TmpValue3[1] = 0x61;
																TmpValue3[2] = SendRxBuf[k + 2];
																TmpValue3[3] = 8;
																TmpValue3[4] = 0;
																for (int i = 5; i <= 11; i++)
																	TmpValue3[i] = (byte)(i - 4);

																Insert_CRC32(ref TmpValue3, count);
																TmpValue3[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue3, ref dwRes);

																bTmp = false;
																break;
															case 'M': // ST8_Temperatur
																if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
																{
																	bTmp = false;
																	break;
																}

																// Same 16-byte layout and contents as the 'L'
																// answer.
																count = 16;
																byte[] TmpValue4 = new byte[count + 1];
																TmpValue4[0] = count;
																TmpValue4[1] = 0x61;
																TmpValue4[2] = SendRxBuf[k + 2];
																TmpValue4[3] = 8;
																TmpValue4[4] = 0;
																for (int i = 5; i <= 11; i++)
																	TmpValue4[i] = (byte)(i - 4);

																Insert_CRC32(ref TmpValue4, count);
																TmpValue4[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue4, ref dwRes);

																bTmp = false;
																break;
															case 'S': // ST8 Signal Start
																if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
																{
																	bTmp = false;
																	break;
																}

																// Data bytes 4..9 are 0, 0, 1, 2, 3, 4; CRC over
																// 2..9, stored at 10..13, terminator at 14.
																count = 14;
																byte[] TmpValue5 = new byte[count + 1];
																TmpValue5[0] = count;
																TmpValue5[1] = 0x61;
																TmpValue5[2] = SendRxBuf[k + 2];
																TmpValue5[3] = 6;
																TmpValue5[4] = 0;
																for (int i = 5; i <= 9; i++)
																	TmpValue5[i] = (byte)(i - 5);

																Insert_CRC32(ref TmpValue5, count);
																TmpValue5[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue5, ref dwRes);

																bTmp = false;
																break;
															case 'U':
																if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
																{
																	bTmp = false;
																	break;
																}

																// Data bytes 4..8 are 0, 1, 2, 3, 4; CRC over 2..8,
																// stored at 9..12, terminator at 13.
																count = 13;
																byte[] TmpValue6 = new byte[count + 1];
																TmpValue6[0] = count;
																TmpValue6[1] = 0x61;
																TmpValue6[2] = SendRxBuf[k + 2];
																TmpValue6[3] = 5;
																TmpValue6[4] = 0;
																for (int i = 5; i <= 8; i++)
																	TmpValue6[i] = (byte)(i - 4);

																Insert_CRC32(ref TmpValue6, count);
																TmpValue6[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue6, ref dwRes);

																bTmp = false;
																break;
															default:
																bTmp = false;
																break;
														}
													}
												}
												else if (RecvBufCnt == 9)
												{
													// With 9 bytes after the header the terminator sits
													// at k + 9.
													if (SendRxBuf[k + 9] == 13)
													{
														char ch3 = (char)SendRxBuf[k + 2];
														switch (ch3)
														{
															case 'C':
																if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
																{
																	bTmp = false;
																	break;
																}

																// Data bytes 4..10 are fixed; CRC over 2..10, stored
																// at 11..14, terminator at 15.
																count = 15;
																byte[] TmpValue7 = new byte[count + 1];
																TmpValue7[0] = count;
																TmpValue7[1] = 0x61;
																TmpValue7[2] = SendRxBuf[k + 2];
																TmpValue7[3] = 7;
																TmpValue7[4] = 0;
																TmpValue7[5] = 3;
																TmpValue7[6] = 31;
																TmpValue7[7] = 3;
																TmpValue7[8] = 32;
																TmpValue7[9] = 3;
																TmpValue7[10] = 33;
																Insert_CRC32(ref TmpValue7, count);
																TmpValue7[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue7, ref dwRes);

																bTmp = false;
																break;
															case 'D':
															case 'F':
																if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
																{
																	bTmp = false;
																	break;
																}
																// Waits 15 ms per unit of the byte at k + 4, e.g. 20
																// gives 300 ms and 255 gives 3825 ms, during which
																// this loop receives nothing.
																if (ch3 == 'F')
																	System.Threading.Thread.Sleep(SendRxBuf[k + 4] * 15);

																count = 9;  // StKwCl.AMsgHeader.ResCmd_ByteCnt
																byte[] TmpValue8 = new byte[count + 1];
																TmpValue8[0] = count;
																TmpValue8[1] = 0x61;
																TmpValue8[2] = SendRxBuf[k + 2];
																TmpValue8[3] = 1;
																TmpValue8[4] = 0; // Data;

																Insert_CRC32(ref TmpValue8, count);
																TmpValue8[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue8, ref dwRes);

																bTmp = false;
																break;
															default:
																bTmp = false;
																break;
														}
													}
												}
												else if (RecvBufCnt == 10)
												{
													// With 10 bytes after the header the terminator sits
													// at k + 10.
													if (SendRxBuf[k + 10] == 13)
													{
														char ch4 = (char)SendRxBuf[k + 2];
														switch (ch4)
														{
															case 'G':
																if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
																{
																	bTmp = false;
																	break;
																}

																// Data bytes 4..12 are 0, 0, 1, … 7; CRC over 2..12,
																// stored at 13..16, terminator at 17.
																count = 17;
																byte[] TmpValue9 = new byte[count + 1];
																TmpValue9[0] = count;
																TmpValue9[1] = 0x61;
																TmpValue9[2] = SendRxBuf[k + 2];
																TmpValue9[3] = 8;  // StKwCl.MsgSet_BaseAdrByteCnt
																TmpValue9[4] = 0;
																for (int i = 5; i <= 12; i++)
																	TmpValue9[i] = (byte)(i - 5);
																Insert_CRC32(ref TmpValue9, count);
																TmpValue9[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue9, ref dwRes);

																bTmp = false;
																break;
															case 'K':
																if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
																{
																	bTmp = false;
																	break;
																}

																// Data bytes 4..10 are 0, 1, … 6; CRC over 2..10,
																// stored at 11..14, terminator at 15.
																count = 15;
																byte[] TmpValue10 = new byte[count + 1];
																TmpValue10[0] = count;
																TmpValue10[1] = 0x61;
																TmpValue10[2] = SendRxBuf[k + 2];
																TmpValue10[3] = 7;
																TmpValue10[4] = 0;
																for (int i = 5; i <= 10; i++)
																	TmpValue10[i] = (byte)(i - 4);
																Insert_CRC32(ref TmpValue10, count);
																TmpValue10[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue10, ref dwRes);

																bTmp = false;
																break;
															default:
																bTmp = false;
																break;
														}
													}
												}
												else if (RecvBufCnt == 11)
												{
													// With 11 bytes after the header only 'A' and 'H'
													// are answered, with the 9-byte short answer.
													if (SendRxBuf[k + 11] == 13)
													{
														char ch5 = (char)SendRxBuf[k + 2];
														if (ch5 == 'A' || ch5 == 'H')
														{
															if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
															{
																bTmp = false;
															}
															else
															{
																count = 9;  // StKwCl.AMsgHeader.ResCmd_ByteCnt
																byte[] TmpValue11 = new byte[count + 1];
																TmpValue11[0] = count;
																TmpValue11[1] = 0x61;
																TmpValue11[2] = SendRxBuf[k + 2];
																TmpValue11[3] = 1;
																TmpValue11[4] = 0; // Data
																Insert_CRC32(ref TmpValue11, count);
																TmpValue11[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue11, ref dwRes);

																bTmp = false;
															}
														}
														else { bTmp = false; }
													}
												}
												else if (RecvBufCnt == 12)
												{
													// With 12 bytes after the header only 'I' is
													// answered, with the 9-byte short answer.
													if (SendRxBuf[k + 12] == 13)
													{
														char ch6 = (char)SendRxBuf[k + 2];
														if (ch6 == 'I')
														{
															if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
															{
																bTmp = false;
															}
															else
															{
																count = 9;  // StKwCl.AMsgHeader.ResCmd_ByteCnt
																byte[] TmpValue12 = new byte[count + 1];
																TmpValue12[0] = count;
																TmpValue12[1] = 0x61;
																TmpValue12[2] = SendRxBuf[k + 2];
																TmpValue12[3] = 1;
																TmpValue12[4] = 0; // Data
																Insert_CRC32(ref TmpValue12, count);
																TmpValue12[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue12, ref dwRes);

																bTmp = false;
															}
														}
														else { bTmp = false; }
													}
												}
												else if (RecvBufCnt == 13)
												{
													// With 13 bytes after the header only 'R' is
													// answered, with the 9-byte short answer.
													if (SendRxBuf[k + 13] == 13)
													{
														char ch7 = (char)SendRxBuf[k + 2];
														if (ch7 == 'R')
														{
															if (!Check_CRC32(k, SendRxBuf, RecvBufCnt))
															{
																bTmp = false;
															}
															else
															{
																count = 9;  // StKwCl.AMsgHeader.ResCmd_ByteCnt
																byte[] TmpValue13 = new byte[count + 1];
																TmpValue13[0] = count;
																TmpValue13[1] = 0x61;
																TmpValue13[2] = SendRxBuf[k + 2];
																TmpValue13[3] = 1;
																TmpValue13[4] = 0; // Data
																Insert_CRC32(ref TmpValue13, count);
																TmpValue13[count] = 13; // StKwCl.EOTU8

																dwRes = 0;
																SendPacketAnswer2(k, src_phyid, TmpValue13, ref dwRes);

																bTmp = false;
															}
														}
														else { bTmp = false; }
													}
												}
											}

											// Reached with bTmp true only when no answer was
											// built, so the received frame goes back unchanged.
											if (bTmp)
											{
												dwRes = 0;
												SendPacketAnswer(SendRxBuf, ref dwRes);
											}
										}
									}
								}// if (RecvBufCnt > 0)
							}// if (dwRes == 0)
						}
					}
				}
				else
				{
					if (!HandleReceivedPackets)
						DataReceived(dwRes, RSSI_Byte, HandleReceivedPackets, TmpDataArr, TmpDataArr2); // bytes received
				}
			}
		}

		/// <summary>
		/// ReceiveThread passes 0xFF as bProCmd and the two 256-byte buffers, the first holding the
		/// received frame.
		/// </summary>
		public delegate void DataReceivedEventHandler(UInt32 dwRes, byte bProCmd, bool HandleReceivedPackets, byte[] bRecvData1, byte[] bRecvData2);
		public event DataReceivedEventHandler DataReceived;

		/// <summary>
		/// Raised by SendPacketAnswer and SendPacketAnswer2 on the sending thread, which is the
		/// receive thread for answers built there.
		/// </summary>
		public delegate void DataSendEventHandler(UInt32 dwRes, byte[] bSendData);
		public event DataSendEventHandler DataSend;


		/// <summary>
		/// Needs both events subscribed because the thread and its answers raise them; each refusal
		/// has its own code, and dwRes is left unchanged on success.
		/// </summary>
		public bool StartReceiveThread(UInt32 dwMilliseconds, 
					   bool HandleReceivedPackets, bool ReSendRecvData, ref UInt32 dwRes)
		{
			if (this.DataSend == null)
			{
				dwRes = 0x7DDDDDDD;
				return false;
			}

			if (this.DataReceived == null)
			{
				dwRes = 0x7EEEEEEE;
				return false;
			}

			if (this.RecvThread != null)
			{
				// Any state other than Stopped, including Unstarted or waiting, counts as still
				// running and blocks a new thread.
				if (this.RecvThread.ThreadState != System.Threading.ThreadState.Stopped)
				{
					dwRes = 0x7FFFFFFF;
					return false;
				}
			}
			// The thread is created as a foreground thread, so a running receive loop keeps the
			// process alive until it ends or CleanUp aborts it.
			this.RecvThread = new System.Threading.Thread(this.ReceiveThread);
			ReceiveThreadParams Para;
			Para.dwMilliseconds = dwMilliseconds;
			Para.HandleReceivedPackets = HandleReceivedPackets;
			Para.ReSendRecvData = ReSendRecvData;

			RecvThread.Start(Para); 
			return true;
		}

		public bool CancelReceive(ref UInt32 dwRes)
		{
			dwRes = STK_CancelReceive();
			if (dwRes != 0)
				return false;
			return true;
		}

		/// <summary>
		/// The native return code is discarded; false is returned when the call does not set the
		/// value.
		/// </summary>
		public bool GetAutoSetNextReceive()
		{
			bool IAutoSetNextReceive = false;
			STK_GetAutoSetNextReceive(ref IAutoSetNextReceive);
			return IAutoSetNextReceive;
		}
	}
}
