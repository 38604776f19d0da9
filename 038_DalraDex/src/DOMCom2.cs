/*
 * Builds and checks byte frames for a radio link. Each frame starts with a length byte, followed
 * by fixed header bytes: the RF sequence number at 3, the command at 5, L and S at 6 and 7, and
 * the receiver sync word high byte first at 10..11. Some commands add a payload of 16-byte blocks
 * passed through AES128 with either the key string or AES.ProKey(true). The Build_ methods fill a
 * caller's send buffer, and every one of them advances the shared RF sequence number;
 * Build_PRO_RFCommand also advances the AES sequence number. The Check_ methods validate a
 * received buffer of the same layout and decrypt its payload into a caller's array. Answers are
 * compared against these counters as the last Build_ call left them, so a reply must be checked
 * before the next frame is built. Check failures return false with a code in dwRes, while builders
 * throw on a too-short buffer or bad value length.
 */
using System;
using Microsoft.VisualBasic;
using System.Security.Cryptography;

namespace DalraDex
{
	class DOMCom2
	{
		/// <summary>
		/// Block cipher helper; after each Encrypt4 or Decrypt4 call the code reads the result back
		/// from the same 16-byte array it passed in.
		/// </summary>
		private AES128	AES;
		private System.Random rnd;
		/// <summary>
		/// 0 means not yet seeded; once Insert_AES_SequenceNr has run it stays in 1..32000, and
		/// command answers must echo it.
		/// </summary>
		private int	AES_SequenceNr;
		/// <summary>
		/// 0 means not yet seeded; once Insert_RF_SequenceNr has run it stays in 1..255.
		/// </summary>
		private byte	RF_SequenceNr;

		/// <summary>
		/// Key string used for every block not encrypted with AES.ProKey(true); replaced only
		/// through AESKey32.
		/// </summary>
		private string	strAESKey32 = new string('0', 32);

		/// <summary>
		/// Five bytes sent at payload offsets 8..12 by Build_PRO_RFGoButtonCmd.
		/// </summary>
		private byte[]	bDevTypSNr5 = new byte[] {0xFF, 0xFF, 0xFF, 0xFF, 0xFF};
		//
		public		DOMCom2()
		{
			AES = new AES128();
			rnd = new System.Random();
			AES_SequenceNr = 0;
			RF_SequenceNr = 0;
		}
			
		/// <summary>
		/// Setting 0 makes the next Build_ call pick a new random start.
		/// </summary>
		public byte RFSequenceNr
		{
			get
			{
				return RF_SequenceNr;
			}
			set
			{
				RF_SequenceNr = value;
			}
		}
		/// <summary>
		/// Setting 0 makes the next Build_PRO_RFCommand pick a new random start.
		/// </summary>
		public int AESSequenceNr
		{
			get
			{
				return AES_SequenceNr;
			}
			set
			{
				AES_SequenceNr = value;
			}
		}

		public string AESKey32
		{
			get
			{
				return strAESKey32;
			}
			set
			{
				// Any length other than 32 is ignored and the previous key stays in use.
				if (value.Length == 32)
				{
					strAESKey32 = value;
				}
			}
		}
		public byte[] DeviceTypSNr
		{
			get
			{
				return bDevTypSNr5;
			}
			set
			{
				// Stores the caller's array reference rather than a copy, and the getter hands out
				// the internal array.
				if (value != null && value.Length == 5)
				{
					bDevTypSNr5 = value;
				}
			}
		}
		// zahl in hex string mit führenden '0' umwandeln
		private string hex0(int value, int Length)
		{
			// Pads the hex digits with zeros and keeps the rightmost Length characters, e.g.
			// hex0(10, 4): "A" becomes "0000A", then "000A"; longer hex strings lose their leading
			// digits.
			string s;
			if (Length < 1) Length = 1;
			s = value.ToString("X");
			return (Strings.Right(new string('0', Length) + s, Length));
		}
		private void Insert_UInt16(ushort wValue, int idx, byte[] bBuffer)
		{
			// Writes big-endian from the last index backwards, e.g. 0x1234 at idx 10 puts 0x34 at
			// 11, then 0x12 at 10.
			for (var i = idx + 1; i >= idx; i--)
			{
				bBuffer[i] = (byte)(wValue & 0x00FF);
				wValue >>= 8;
			}
		}
		private void Insert_UInt32(UInt32 dwValue, int idx, byte[] bBuffer)
		{
			// Same scheme over idx..idx+3, most significant byte at idx.
			for (var i = idx + 3; i >= idx; i--)
			{
				bBuffer[i] = (byte)(dwValue & 0x000000FF);
				dwValue >>= 8;
			}
		}
		private void Insert_RF_SequenceNr(int idx, byte[] bBuffer)
		{
			// First use seeds a random start in 0..254, since Next's bound is exclusive.
			if (RF_SequenceNr == 0)
			{
				RF_SequenceNr = (byte)(rnd.Next(255) & 0x00FF);
			}
			// The byte increment wraps 255 to 0, which is skipped, so every inserted value is
			// 1..255 and the counter never falls back to the unseeded state by itself.
			RF_SequenceNr++;
			if (RF_SequenceNr == 0) RF_SequenceNr = 1;
			bBuffer[idx] = RF_SequenceNr;
		}
		private void Insert_AES_SequenceNr(int idx, byte[] bBuffer)
		{
			if (AES_SequenceNr == 0)
			{
				// Seed 0..31999; after the increment and the wrap from 32001 to 1, sent values lie
				// in 1..32000.
				AES_SequenceNr = rnd.Next(32000);
			}
			AES_SequenceNr++;
			if (AES_SequenceNr > 32000) AES_SequenceNr = 1;
			bBuffer[idx++] = (byte)((AES_SequenceNr >> 8) & 0xFF); // MSB first
			bBuffer[idx] = (byte)(AES_SequenceNr & 0xFF);
		}
		// crc over all data except SyncWord
		private UInt16 M16C_crc16(byte input, UInt16 crc_buff)
		{
			byte	i;
			UInt16	flip;
			const UInt16 poly = 0x8408;  // 0x8408 = x^0 + x^5 + x^12 (1000 0100 0000 1000)

			// Consumes the byte least significant bit first: when the low crc bit differs from the
			// input bit, the shifted crc is XORed with poly, the bit-reversed form of 0x1021.
			// Callers start from 0 and chain bytes, e.g. the single byte 0x01 gives 0x1189.
			for (i = 0; i < 8; i++)
			{
				if (((crc_buff & 0x0001) ^ (input & 0x0001)) == 1)
				{
					flip = poly;
				}
				else
				{
					flip = 0x0000;
				}
				crc_buff >>= 1;
				crc_buff ^= flip;
				input >>= 1;
			}
			return (crc_buff);
		}

		/// <summary>
		/// bRecvBuf[0] counts the bytes after it, so the frame spans 0..PacketLen. On success
		/// bProCmd holds the command, and a frame with payload replaces bRecvData with a new array:
		/// S at index 0 and the decrypted bytes at 1..S.
		/// </summary>
		public bool Check_PRO_RFData(ushort wSyncWord, byte[] bRecvBuf, ref byte bProCmd, ref byte[] bRecvData, ref UInt32 dwRes)
		{
			int PacketLen,Len;
			byte D1, M, S;
			int i, j, k;
			byte[] bData;

			dwRes = 0x00000000;
			PacketLen = bRecvBuf[0];
			// Long frames carry 12 header bytes plus 0, 1, 2 or 3 encrypted blocks, hence lengths
			// 11, 27, 43 and 59.
			if (PacketLen >= 11)
			{
				if (PacketLen != 11 && PacketLen != 27 && PacketLen != 43 && PacketLen != 59)
				{
					dwRes = 0x30002000;
					return false;
				}
				if (bRecvBuf[1] != 0x20)
				{
					dwRes = 0x30002001;
					return false;
				}
				// Long frames need the low two bits of byte 2 cleared, while two-byte frames below
				// need them equal to 1.
				if ((bRecvBuf[2] & 0x03) != 0x00)
				{
					dwRes = 0x30002002;
					return false;
				}
				D1 = bRecvBuf[3];    // Datahead
				M = bRecvBuf[4];
				// M chooses the key: 0x10 frames use strAESKey32, and 0x30 frames are accepted
				// only with command 0 and use AES.ProKey(true). Both branches check byte 8 and the
				// sync word.
				if (M == 0x10)
				{
					bProCmd = bRecvBuf[5];
					S = bRecvBuf[6];
					if (bRecvBuf[8] != 0x11)
					{
						dwRes = 0x30002008;
						return false;
					}
					if (bRecvBuf[10] != (byte)(wSyncWord >> 8) || bRecvBuf[11] != (byte)(wSyncWord & 0xFF))
					{
						dwRes = 0x3000200A;
						return false;
					}
				}
				else if (M == 0x30 && bRecvBuf[5] == 0x00)
				{
					bProCmd = bRecvBuf[5];
					S = bRecvBuf[6];
					if (bRecvBuf[8] != 0x11)
					{
						dwRes = 0x30002008;
						return false;
					}
					if (bRecvBuf[10] != (byte)(wSyncWord >> 8) || bRecvBuf[11] != (byte)(wSyncWord & 0xFF))
					{
						dwRes = 0x3000200A;
						return false;
					}
				}
				else
				{
					dwRes = 0x30002004;
					return false;
				}
				// An 11-byte frame has no payload, so bRecvData stays untouched and true is
				// returned.
				if (PacketLen != 11)
				{
					// Block count, e.g. 43 gives (43-11)/16 = 2.
					Len = ((PacketLen - 11) / 16);
					bData = new byte[16];
					byte[] bBuf = new byte[16 * Len];
					// PacketLen must be an index inside bRecvBuf, and S cannot exceed the
					// decrypted bytes available.
					if (PacketLen >= bRecvBuf.Length || S > bBuf.Length)
					{
						dwRes = 0x30002006;
						return false;
					}

					j = 0;
					k = 0;
					// Bytes 12..PacketLen are gathered 16 at a time; each full group is decrypted
					// and appended to bBuf at k.
					for (i = 12; i <= PacketLen; i++)
					{
						bData[j++] = bRecvBuf[i];
						if (j == 16)
						{
							if (M == 0x30)
							{
								AES.Decrypt4(bData, AES.ProKey(true));
							}
							else
							{
								AES.Decrypt4(bData, strAESKey32);
							}
							j = 0;
							for (var l = 0; l < 16; l++)
							{
								bBuf[k + l] = bData[l];
							}
							k += 16;
							j = 0;
						}
					}

					// Each command allows only fixed payload sizes, e.g. 0x03 with S 42 needs the
					// 59-byte frame, because 43 yields only 32 bytes. Any other command fails
					// after decryption.
					switch (bProCmd)
					{
						case 0x00 :
							if (S != 21)
							{
								dwRes = 0x30002006;
								return false;
							}
							bRecvData = new byte[1 + S];
							Array.Copy(bBuf, 0, bRecvData, 1, S);
							bRecvData[0] = S;
							break;
						case 0x03 :
							if ((S != 14 && S != 28) && S != 42)
							{
								dwRes = 0x30002006;
								return false;
							}
							bRecvData = new byte[1 + S];
							Array.Copy(bBuf, 0, bRecvData, 1, S);
							bRecvData[0] = S;
							break;
						case 0x04 :
							if (S != 9)
							{
								dwRes = 0x30002006;
								return false;
							}
							bRecvData = new byte[1 + 9];
							Array.Copy(bBuf, 0, bRecvData, 1, 9);
							bRecvData[0] = 9;
							break;
						case 0x07 :
							if (S != 8)
							{
								dwRes = 0x30002006;
								return false;
							}
							bRecvData = new byte[1 + 8];
							Array.Copy(bBuf, 0, bRecvData, 1, 8);
							bRecvData[0] = 8;
							break;
						default:
							dwRes = 0x30002005;
							return false;
					}
				}
			}
			else
			{
				// Two-byte frames with byte 1 0x10 or 0x30 are reported as the pseudo commands
				// 0xF1 and 0xF3, leaving dwRes at 0.
				if (PacketLen == 2 && bRecvBuf[1] == 0x10 && (bRecvBuf[2] & 0x03) == 0x01)
				{
					bProCmd = 0xF1;
				}
				else if (PacketLen == 2 && bRecvBuf[1] == 0x30 && (bRecvBuf[2] & 0x03) == 0x01)
				{
					bProCmd = 0xF3;
				}
				else
				{
					dwRes = 0x30002000;
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Accepts answers with command 0x06 and fills the caller's bRecvData so that byte 0 ends
		/// as the count of bytes after it: D2 and D3 at 1..2, data from 3. Byte 8 picks the mode.
		/// 0x11 is one complete encrypted answer, 0x21 and 0x31 restart a plain collection, 0x32
		/// appends to it, and 0x22 and 0x33 append and then decrypt everything collected. The
		/// caller must therefore pass the same bRecvData across these calls.
		/// </summary>
		public bool Check_PRO_RFCmdAnswer(ushort wSyncWord, byte[] bRecvBuf, byte[] bRecvData, ref UInt32 dwRes)
		{
			int PacketLen, Len;
			byte D1, M, S;
			int i, j, k;
			byte SM;
			byte L, D2, D3;
			byte[] bData;

			PacketLen = bRecvBuf[0];
			// 25 bytes is the minimum frame length.
			if (PacketLen < 0x19)
			{
				dwRes = 0x30001000;
				return false;
			}
			if (bRecvBuf[1] != 0x20)
			{
				dwRes = 0x30001001;
				return false;
			}
			D1 = bRecvBuf[3]; // Datahead
			M = bRecvBuf[4];
			if (M != 0x10)
			{
				dwRes = 0x30001004;
				return false;
			}
			if (bRecvBuf[5] != 0x06)
			{
				dwRes = 0x30001005;
				return false;
			}
			SM = bRecvBuf[8];
			if (SM != 0x11 && SM != 0x21 && SM != 0x22 && SM != 0x31 && SM != 0x32 && SM != 0x33)
			{
				dwRes = 0x30001008;
				return false;
			}
			L = bRecvBuf[6];
			Len = 0;
			if (SM == 0x11)
			{
				// L counts D2, D3 and the blocks, so L-2 must be a positive multiple of 16, e.g. L
				// 34 gives Len 2. The frame may not carry more blocks than L announces, and
				// bRecvData needs 3 + 16*Len bytes.
				if (bRecvBuf[6] < 0x12) // L=18 MinLen
				{
					dwRes = 0x30001006;
					return false;
				}
				if (((bRecvBuf[6] - 2) % 16) != 0)
				{
					dwRes = 0x30001006;
					return false;
				}
				Len = ((L - 2) / 16);
				if (PacketLen >= bRecvBuf.Length || (PacketLen - 13) / 16 > Len || bRecvData.Length < (16 * Len) + 3)
				{
					dwRes = 0x30001006;
					return false;
				}
			}
			S = bRecvBuf[7];
			D2 = 0;
			D3 = 0;
			if (bRecvBuf[10] != (byte)(wSyncWord >> 8) || bRecvBuf[11] != (byte)(wSyncWord & 0xFF))
			{
				dwRes = 0x3000100A;
				return false;
			}
			if (SM == 0x11)
			{
				D2 = bRecvBuf[12];
				D3 = bRecvBuf[13];
			}
			else if (SM == 0x21 || SM == 0x31)
			{
				D2 = bRecvBuf[12];
				D3 = bRecvBuf[13];
			}

			if (SM == 0x11)
			{
				var j1 = new byte[16];
				bData = new byte[16 * Len];

				j = 0;
				k = 0;
				// Decryption starts at 14 because 12..13 carry plain D2 and D3.
				for (i = 14; i <= PacketLen; i++)
				{
					j1[j++] = bRecvBuf[i];
					if (j == 16)
					{
						AES.Decrypt4(j1, strAESKey32);
						j = 0;
						for (var l = 0; l < 16; l++)
						{
							bData[k + l] = j1[l];
						}
						k += 16;
						j = 0;
					}
				}

				// Decrypted bytes 0 and 1 must echo AES_SequenceNr from the last
				// Build_PRO_RFCommand, low byte at 0 and high byte at 1.
				if (((byte)(AES_SequenceNr & 0xFF)) != bData[0] || ((byte)((AES_SequenceNr >> 8) & 0xFF)) != bData[1])
				{
					dwRes = 0x3000100E;
					return false;
				}
				ushort wCRC = 0x0000;
				// The CRC covers all decrypted bytes except the last two, which must hold it low
				// byte first. After the loop, i indexes the first CRC byte.
				k = (16 * Len) - 2;
				for (i = 0; i < k; i++)
				{
					wCRC = M16C_crc16(bData[i], wCRC);
				}
				if (((byte)(wCRC & 0x00FF)) != bData[i] || ((byte)((wCRC >> 8) & 0x00FF)) != bData[i + 1])
				{
					dwRes = 0x3000100F;
					return false;
				}
				bRecvData[0] = L;
				bRecvData[1] = D2;
				bRecvData[2] = D3;
				
				for (i = 0; i < (16 * Len); i++)
				{
					bRecvData[i + 3] = bData[i];
				}
				return true;
			}
			else if (SM == 0x21 || SM == 0x31)
			{
				// L must be at least 2 and fit both buffers. Setting bRecvData[0] to L starts a
				// new collection, and L-2 plain bytes from frame offset 14 go to bRecvData[3..].
				if (L < 2 || L + 12 > bRecvBuf.Length || L + 1 > bRecvData.Length)
				{
					dwRes = 0x30001006;
					return false;
				}
				bRecvData[0] = L;
				bRecvData[1] = D2;
				bRecvData[2] = D3;
				L -= 2;
				for (i = 0; i < L; i++)
				{
					bRecvData[i + 3] = bRecvBuf[i + 14];
				}
				return true;
			}

			if (SM == 0x32)
			{
				// Appends L raw bytes from frame offset 12 after the bRecvData[0] bytes already
				// held, e.g. 18 held plus L 16 fills 19..34 and sets 34. The total must fit in a
				// byte and in bRecvData.
				i = bRecvData[0] + 1;
				if (L + 12 > bRecvBuf.Length || i + L > bRecvData.Length || bRecvData[0] + L > 0xFF)
				{
					dwRes = 0x30001006;
					return false;
				}
				bRecvData[0] = (byte)(bRecvData[0] + L);
				for (j = 0; j < L; j++)
				{
					bRecvData[j + i] = bRecvBuf[j + 12];
				}
				return true;
			}
			else if (SM == 0x22 || SM == 0x33)
			{
				i = bRecvData[0] + 1;
				if (L + 12 > bRecvBuf.Length || i + L > bRecvData.Length || bRecvData[0] + L > 0xFF)
				{
					dwRes = 0x30001006;
					return false;
				}
				bRecvData[0] = (byte)(bRecvData[0] + L);

				for (j = 0; j < L; j++)
				{
					bRecvData[j + i] = bRecvBuf[j + 12];
				}
				var l = bRecvData[0];

				// Bytes 3..l hold l-2 bytes of collected ciphertext, which must form whole blocks,
				// e.g. l 34 gives two blocks.
				var LC = (l - 2);
				if (LC < 16 || (LC % 16) != 0)
				{
					dwRes = 0x30001016;
					return false;
				}

				var c = new byte[16];
				bData = new byte[LC];
				j = 0;
				k = 0;
				for (i = 3; i <= l; i++)
				{
					c[j++] = bRecvData[i];
					if (j == 16)
					{
						AES.Decrypt4(c, strAESKey32);
						j = 0;
						for (var i1 = 0; i1 < 16; i1++)
						{
							bData[k + i1] = c[i1];
						}
						k += 16;
						j = 0;
					}
				}

				// The same echo and CRC rules as the 0x11 mode apply, with their own codes.
				if (((byte)(AES_SequenceNr & 0xFF)) != bData[0] || ((byte)((AES_SequenceNr >> 8) & 0xFF)) != bData[1])
				{
					dwRes = 0x3000101E;
					return false;
				}
				ushort wCRC = 0x0000;
				k = LC - 2;
				for (i = 0; i < k; i++)
				{
					wCRC = M16C_crc16(bData[i], wCRC);
				}
				if (((byte)(wCRC & 0x00FF)) != bData[i] || ((byte)((wCRC >> 8) & 0x00FF)) != bData[i + 1])
				{
					dwRes = 0x3000101F;
					return false;
				}
				// The plaintext replaces the ciphertext in bRecvData[3..].
				for (i = 0; i < LC; i++)
				{
					bRecvData[i + 3] = bData[i];
				}
				return true;
			}
			return true;
		}
		/// <summary>
		/// Accepts only a 27-byte frame with command 0x12, L 8 and S 1. The block at 12..27 is
		/// decrypted into bRecvData[0..15].
		/// </summary>
		public bool Check_PRO_RFChallengeAnswer(ushort wSyncWord, byte[] bRecvBuf, byte[] bRecvData, ref UInt32 dwRes)
		{
			int	PacketLen;
			int	i,j;
			byte[] bData = new byte[16];

			PacketLen = bRecvBuf[0];
			if (PacketLen != 27)
			{
				dwRes = 0x30003000;
				return false;
			}
			if (bRecvBuf[1] != 0x20)
			{
				dwRes = 0x30003001;
				return false;
			}
			if (bRecvBuf[4] != 0x10)
			{
				dwRes = 0x30003004;
				return false;
			}
			if (bRecvBuf[5] != 0x12)
			{
				dwRes = 0x30003005;
				return false;
			}
			if (bRecvBuf[6] != 0x08)
			{
				dwRes = 0x30003006;
				return false;
			} // L = 8
			if (bRecvBuf[7] != 0x01)
			{
				dwRes = 0x30003007; //S = 1
				return false;
			}
			if (bRecvBuf[8] != 0x11)
			{
				dwRes = 0x30003008;
				return false;
			}
			// D1
			if (bRecvBuf[10] != (byte)(wSyncWord >> 8) || bRecvBuf[11] != (byte)(wSyncWord & 0xFF))
			{
				dwRes = 0x3000300A;
				return false;
			}
			// D2,D3
			j = 0;
			for (i = 12; i <= PacketLen; i++)
			{
				bData[j++] = bRecvBuf[i];
			}

			AES.Decrypt4(bData, strAESKey32);

			for (i = 0; i < 16; i++)
			{
				bRecvData[i] = bData[i];
			}
			// Plaintext bytes 4..7 must equal RF_SequenceNr+1..+4, the values
			// Build_PRO_RFChallengeCmd encrypted, so no other Build_ call may run in between. The
			// sums wrap within a byte, e.g. 254 expects 255, 0, 1, 2.
			j = 4;
			for (i = 0; i < 4; i++)
			{
				if (bRecvData[j++] != (byte)(RF_SequenceNr + (i + 1) & 0xFF))
				{
					dwRes = 0x3000300B;
					return false;
				}
			}
			return true;
		}
		public bool Check_PRO_RFGoButtonAnswer(ushort wSyncWord, byte[] bRecvBuf, byte[] bRecvData, ref UInt32 dwRes, ref bool GoButtonCmdDenied)
		{
			int	PacketLen;
			int	i,j;
			byte L,S;
			byte[] bData = new byte[16];

			PacketLen = bRecvBuf[0];

			if (PacketLen != 27)
			{
				dwRes = 0x30004000;
				return false;
			}
			if (bRecvBuf[1] != 0x20)
			{
				dwRes = 0x30004001;
				return false;
			}
			if (bRecvBuf[4] != 0x10)
			{
				dwRes = 0x30004004;
				return false;
			}
			if (bRecvBuf[5] != 0x13)
			{
				dwRes = 0x30004005;
				return false;
			}
			GoButtonCmdDenied = false;
			L = bRecvBuf[6];
			// L 0x0E with S bit 0 clear marks a refusal: after the marker and sync checks it
			// returns true with GoButtonCmdDenied set and bRecvData untouched. Otherwise L must be
			// 1 with S bit 0 set, and the block is decrypted into bRecvData[0..15].
			if ((L == 0x0E) && ((bRecvBuf[7] & 0x01) == 0))
			{
				GoButtonCmdDenied = true;
			}
			else
			{
				if (L != 0x01)
				{
					dwRes = 0x30004006;
					return false;
				}   // L = 1
				S = bRecvBuf[7];
				if ((S & 0x01) != 0x01)
				{
					dwRes = 0x30004007;
					return false;
				} //S->Bit0 = 1
			}
			if (bRecvBuf[8] != 0x11)
			{
				dwRes = 0x30004008;
				return false;
			}
			// D1
			if (bRecvBuf[10] != (byte)(wSyncWord >> 8) || bRecvBuf[11] != (byte)(wSyncWord & 0xFF))
			{
				dwRes = 0x3000400A;
				return false;
			}
			// D2,D3
			if (GoButtonCmdDenied == true)
			{
				return true;
			}

			j = 0;
			for (i = 12; i <= PacketLen; i++)
			{
				bData[j++] = bRecvBuf[i];
			}

			AES.Decrypt4(bData, strAESKey32);

			for (i = 0; i < 16; i++)
			{
				bRecvData[i] = bData[i];
			}
			return true;
		}
		/// <summary>
		/// An 11-byte acknowledgement without payload, whose byte 5 must echo bCmd and whose L and
		/// S match what Build_PRO_RFData0Cmd sends.
		/// </summary>
		public bool Check_PRO_RFData0Answer(byte bCmd, ushort wSyncWord, byte[] bRecvBuf, ref UInt32 dwRes)
		{
			int	PacketLen;

			PacketLen = bRecvBuf[0];
			if (PacketLen != 11)
			{
				dwRes = 0x30005000;
				return false;
			}
			if (bRecvBuf[1] != 0x20)
			{
				dwRes = 0x30005001;
				return false;
			}
			if (bRecvBuf[4] != 0x10)
			{
				dwRes = 0x30005004;
				return false;
			}
			if (bRecvBuf[5] != bCmd)
			{
				dwRes = 0x30005005;
				return false;
			}
			if (bRecvBuf[6] != 0x00)
			{
				dwRes = 0x30005006;
				return false;
			}
			if (bRecvBuf[7] != 0x01)
			{
				dwRes = 0x30005007;
				return false;
			}
			if (bRecvBuf[8] != 0x11)
			{
				dwRes = 0x30005008;
				return false;
			}
			// D1
			if (bRecvBuf[10] != (byte)(wSyncWord >> 8) || bRecvBuf[11] != (byte)(wSyncWord & 0xFF))
			{
				dwRes = 0x3000500A;
				return false;
			}
			// D2,D3
			return true;
		}
		public void Build_PRO_RFEventAnswer0(ushort wSyncWord, byte[] bSendBuf)
		{
			if (bSendBuf.Length < 13)
			{
				throw new Exception("Build_PRO_RFEventAnswer0: bSendBuf.Length < 13.!");
			}

			// The length byte 12 counts the bytes after it, giving a 13-byte frame with command
			// 0x03, L 1, S 0 and the trailing 0x20 at 12.
			bSendBuf[0] = 0x0C;
			bSendBuf[1] = 0x10;
			bSendBuf[2] = 0x00;
			
			Insert_RF_SequenceNr(3, bSendBuf);

			// Network protocol
			bSendBuf[4] = (byte)0x20;
			bSendBuf[5] = (byte)0x03;
			bSendBuf[6] = 0x01;
			bSendBuf[7] = 0x00;

			// M-Link protocol
			bSendBuf[8] = 0x11;
			bSendBuf[9] = 0x00;

			// receiver address
			Insert_UInt16(wSyncWord, 10, bSendBuf);
			
			bSendBuf[12] = 0x20;
		}
		public void Build_PRO_RFEventAnswer1(ushort wSyncWord, byte[] bSendBuf)
		{
			if (bSendBuf.Length < 12)
			{
				throw new Exception("Build_PRO_RFEventAnswer1: bSendBuf.Length < 12.!");
			}
		
			// The 12-byte variant with L 0, S 1 and no trailing byte.
			bSendBuf[0] = 0x0B;
			bSendBuf[1] = 0x10;
			bSendBuf[2] = 0x00;

			Insert_RF_SequenceNr(3, bSendBuf);

			// Network protocol
			bSendBuf[4] = (byte)0x20;
			bSendBuf[5] = (byte)0x03;
			bSendBuf[6] = (byte)0x00;
			bSendBuf[7] = (byte)0x01;

			// M-Link protocol
			bSendBuf[8] = 0x11;
			bSendBuf[9] = 0x00;

			// receiver address
			Insert_UInt16(wSyncWord, 10, bSendBuf);
		}
		public void Build_PRO_RFStatusAnswer0(ushort wSyncWord, byte[] bSendBuf)
		{
			if (bSendBuf.Length < 13)
			{
				throw new Exception("Build_PRO_RFStatusAnswer0: bSendBuf.Length < 13.!");
			}

			// Same 13-byte layout as Build_PRO_RFEventAnswer0, but with command 0x04.
			bSendBuf[0] = 0x0C;
			bSendBuf[1] = 0x10;
			bSendBuf[2] = 0x00;
			
			Insert_RF_SequenceNr(3, bSendBuf);

			// Network protocol
			bSendBuf[4] = (byte)0x20;
			bSendBuf[5] = (byte)0x04;
			bSendBuf[6] = (byte)0x01;
			bSendBuf[7] = (byte)0x00;

			// M-Link protocol
			bSendBuf[8] = 0x11;
			bSendBuf[9] = 0x00;

			// receiver address
			Insert_UInt16(wSyncWord, 10, bSendBuf);
			
			bSendBuf[12] = 0x20;
		}
		public void Build_PRO_RFStatusAnswer1(ushort wSyncWord, byte[] bSendBuf)
		{
			if (bSendBuf.Length < 12)
			{
				throw new Exception("Build_PRO_RFStatusAnswer1: bSendBuf.Length < 12.!");
			}
		
			// Same 12-byte layout as Build_PRO_RFEventAnswer1, but with command 0x04.
			bSendBuf[0] = 0x0B;
			bSendBuf[1] = 0x10;
			bSendBuf[2] = 0x00;

			Insert_RF_SequenceNr(3, bSendBuf);

			// Network protocol
			bSendBuf[4] = (byte)0x20;
			bSendBuf[5] = (byte)0x04;
			bSendBuf[6] = (byte)0x00;
			bSendBuf[7] = (byte)0x01;

			// M-Link protocol
			bSendBuf[8] = 0x11;
			bSendBuf[9] = 0x00;

			// receiver address
			Insert_UInt16(wSyncWord, 10, bSendBuf);
		}
		public void Build_PRO_RFInitAnswer1(ushort wSyncWord, byte[] bSendBuf, byte[] bData)
		{
			if (bSendBuf.Length < 18)
			{
				throw new Exception("Build_PRO_RFInitAnswer1: bSendBuf.Length < 18.!");
			}
		
			// An 18-byte frame with byte 1 0x30 and command 0; bData needs at least 6 bytes, and
			// its index 0 is not sent.
			bSendBuf[0] = 0x11;
			bSendBuf[1] = 0x30;
			bSendBuf[2] = 0x00;

			Insert_RF_SequenceNr(3, bSendBuf);

			// Network protocol
			bSendBuf[4] = (byte)0x20;
			bSendBuf[5] = (byte)0x00;
			bSendBuf[6] = (byte)0x06;
			bSendBuf[7] = (byte)0x01;

			// M-Link protocol
			bSendBuf[8] = 0x11;
			bSendBuf[9] = 0x00;

			// receiver address
			Insert_UInt16(wSyncWord, 10, bSendBuf);

			bSendBuf[12] = 0x10;
			bSendBuf[13] = bData[1];
			bSendBuf[14] = bData[2];
			bSendBuf[15] = bData[3];
			bSendBuf[16] = bData[4];
			bSendBuf[17] = bData[5];
		}
		public void Build_PRO_RFData0Cmd(byte cmd, byte SetSleepMode, ushort wSyncWord, byte[] bSendBuf)
		{
			if (bSendBuf.Length < 12)
			{
				throw new Exception("Build_PRO_RFData0Cmd: bSendBuf.Length < 12.!");
			}

			bSendBuf[0] = 0x0B;
			bSendBuf[1] = 0x10;
			bSendBuf[2] = 0x00;

			Insert_RF_SequenceNr(3, bSendBuf);

			// Network protocol
			bSendBuf[4] = (byte)0x20;
			bSendBuf[5] = cmd;
			bSendBuf[6] = 0x00;
			bSendBuf[7] = 0x01;

			// M-Link protocol
			bSendBuf[8] = 0x11;
			// Any nonzero SetSleepMode writes 1.
			if (SetSleepMode == 0)
			{
				bSendBuf[9] = 0x00;     // Normal
			}
			else
			{
				bSendBuf[9] = 0x01;     // Sleep
			}
			// receiver address
			Insert_UInt16(wSyncWord, 10, bSendBuf);
		}
		public void Build_PRO_RFChallengeCmd(UInt16 wSyncWord, byte[] bSendBuf)
		{
			int	i;

			if (bSendBuf.Length < 27)
			{
				throw new Exception("Build_PRO_RFChallengeCmd: bSendBuf.Length < 27.!");
			}

			bSendBuf[0] = 0x1B;
			bSendBuf[1] = 0x10;
			bSendBuf[2] = 0x00;

			Insert_RF_SequenceNr(3, bSendBuf);

			// Network protocol
			bSendBuf[4] = (byte)0x20;
			bSendBuf[5] = (byte)0x12;	// ChallengeCmd
			bSendBuf[6] = (byte)0x04;	// L = 4*4=16
			bSendBuf[7] = (byte)0x01;	// K

			// M-Link protocol
			bSendBuf[8] = 0x11;
			bSendBuf[9] = 0x00;

			// receiver address
			Insert_UInt16(wSyncWord, 10, bSendBuf);

			/// Sendeblock Encodieren
			var bData = new byte[16];

			// Insert_RF_SequenceNr has already advanced the counter, so the challenge holds the
			// four values after the one in byte 3. The remaining bytes are 0xFF, and the single
			// encrypted block fills 12..27.
			bData[0] = (byte)((RF_SequenceNr + 1) & 0xFF);
			bData[1] = (byte)((RF_SequenceNr + 2) & 0xFF);
			bData[2] = (byte)((RF_SequenceNr + 3) & 0xFF);
			bData[3] = (byte)((RF_SequenceNr + 4) & 0xFF);

			for (i = 4; i < 16; i++)
			{
				bData[i] = (byte)0xFF;
			}
			AES.Encrypt4(bData, strAESKey32);
			for (i = 0; i < 16; i++)
			{
				bSendBuf[12 + i] = bData[i];
			}
		}
		/// <summary>
		/// Rewrites the caller's bRecvBuf, which needs at least 16 bytes. It swaps 0..3 with 4..7
		/// using 8..11 as scratch, puts the device bytes at 8..12 and 0x13 at 13, and keeps 14..15
		/// as they were. For plaintext from Check_PRO_RFChallengeAnswer, the echoed sequence bytes
		/// thus move to 0..3.
		/// </summary>
		public void Build_PRO_RFGoButtonCmd(UInt16 wSyncWord, byte[] bRecvBuf, byte[] bSendBuf)
		{
			int	i;

			if (bSendBuf.Length < 27)
			{
				throw new Exception("Build_PRO_RFGoButtonCmd: bSendBuf.Length < 27.!");
			}

			bSendBuf[0] = 0x1B;
			bSendBuf[1] = 0x10;
			bSendBuf[2] = 0x00;

			Insert_RF_SequenceNr(3, bSendBuf);

			// Network protocol
			bSendBuf[4] = (byte)0x20;
			bSendBuf[5] = (byte)0x13;   // GoButton Cmd
			bSendBuf[6] = (byte)0x0E;
			bSendBuf[7] = (byte)0x01;   // K

			// M-Link protocol
			bSendBuf[8] = 0x11;
			bSendBuf[9] = 0x00;

			// receiver address
			Insert_UInt16(wSyncWord, 10, bSendBuf);

			// build response
			bRecvBuf[8] = bRecvBuf[0];
			bRecvBuf[9] = bRecvBuf[1];
			bRecvBuf[10] = bRecvBuf[2];
			bRecvBuf[11] = bRecvBuf[3];

			bRecvBuf[0] = bRecvBuf[4];
			bRecvBuf[1] = bRecvBuf[5];
			bRecvBuf[2] = bRecvBuf[6];
			bRecvBuf[3] = bRecvBuf[7];

			bRecvBuf[4] = bRecvBuf[8];
			bRecvBuf[5] = bRecvBuf[9];
			bRecvBuf[6] = bRecvBuf[10];
			bRecvBuf[7] = bRecvBuf[11];

			bRecvBuf[8] = bDevTypSNr5[0];
			bRecvBuf[9] = bDevTypSNr5[1];
			bRecvBuf[10] = bDevTypSNr5[2];
			bRecvBuf[11] = bDevTypSNr5[3];
			bRecvBuf[12] = bDevTypSNr5[4];

			bRecvBuf[13] = 0x13;

			/// Sendeblock Encodieren
			var bData = new byte[16];
			// Bytes 0..15 form one block, encrypted into the frame at 12..27.
			for (i = 0; i < 16; i++)
			{
				bData[i] = bRecvBuf[i];
			}
			AES.Encrypt4(bData, strAESKey32); // Sendeblock Encodieren

			for (i = 0; i < 16; i++)
			{
				bSendBuf[12 + i] = bData[i];
			}
		}
		/// <summary>
		/// Rounds up to a multiple of 16 and keeps the low byte: 23 gives 32, 32 stays 32, and 260
		/// gives 272, which becomes 16.
		/// </summary>
		private byte MOD16(int value)
		{
			while ((value % 16) != 0)
			{
				value++;
			}
			return (byte)(value & 0x00ff);
		}

		/// <summary>
		/// Layout: header 0..11, command 12, value length 13, AES sequence number 14..15, value
		/// from 16, then filler and a CRC. Bytes 14 up to bSendBuf[0] are encrypted; the default 29
		/// makes this one block at 14..29.
		/// </summary>
		public void Build_PRO_RFCommand(byte cmd, UInt16 wSyncWord, byte[] bSendBuf, byte[] bValue, int ValueLen)
		{
			int	i;

			if (bSendBuf.Length < 300)
			{
				throw new Exception("Build_PRO_RFCommand: bSendBuf.Length < 300.!");
			}

			bSendBuf[0] = 0x1D;
			bSendBuf[1] = 0x10;
			bSendBuf[2] = 0x00;

			Insert_RF_SequenceNr(3, bSendBuf);

			// Network protocol
			bSendBuf[4] = (byte)0x20;
			bSendBuf[5] = (byte)0x19;
			bSendBuf[6] = (byte)0x12;	// for encoded L = 18	
			bSendBuf[7] = (byte)0x01;   // K

			// M-Link protocol
			bSendBuf[8] = 0x11;
			bSendBuf[9] = 0x00;	// Sleep = 0, else Wake-Up = 1

			// receiver address
			Insert_UInt16(wSyncWord, 10, bSendBuf);

			// Cmd
			bSendBuf[12] = cmd;
			bSendBuf[13] = 0x00;	// len

			Insert_AES_SequenceNr(14, bSendBuf);

			int v;
			byte[] bData;
			ushort wCRC;
			byte bCRC0;
			byte bCRC1;
			switch (cmd)
			{
				case 0x34:// '4'
					if (ValueLen != 1)
					{
						throw new Exception("Build_PRO_RFCommand('4'): ValueLen <> 1.!");
					}
					bSendBuf[13] = 1;
					bSendBuf[16] = bValue[0];
					break;
				case 0x44:// 'D'   // Send Date Time
					bSendBuf[13] = 8;
					var dts = DateTime.UtcNow;
					bSendBuf[16] = (byte)dts.Day;
					bSendBuf[17] = (byte)dts.Month;
					bSendBuf[18] = (byte)(dts.Year / 100);
					bSendBuf[19] = (byte)(dts.Year % 100);
					// Weekday with Monday first returns 1..7, so this byte runs 0 for Monday to 6
					// for Sunday; the year is split into century and year within the century.
					bSendBuf[20] = (byte)(DateAndTime.Weekday(dts, FirstDayOfWeek.Monday) - 1);
					bSendBuf[21] = (byte)(dts.Hour);
					bSendBuf[22] = (byte)(dts.Minute);
					bSendBuf[23] = (byte)(dts.Second);
					break;
				case 0x46:// 'F'
					if (ValueLen < 19 || (ValueLen % 19) != 0)
					{
						throw new Exception("Build_PRO_RFCommand('F'): (ValueLen mod 19) <> 0.!");
					}
					// The encrypted part is the value plus 4 bytes (sequence number and CRC)
					// rounded to 16, e.g. ValueLen 19 gives MOD16(23) 32, bSendBuf[0] 45 and L 34.
					bSendBuf[0] = (byte)(13+MOD16(ValueLen+4));
					bSendBuf[6] = (byte)(bSendBuf[0] - 11);
					bSendBuf[13] = (byte)(ValueLen & 0xFF);
					Array.Copy(bValue, 0, bSendBuf, 16, ValueLen);
					break;
				case 0x47:// 'G'
					if (ValueLen != 5)
					{
						throw new Exception("Build_PRO_RFCommand('G'): ValueLen <> 5.!");
					}
					bSendBuf[13] = 5;
					Array.Copy(bValue, 0, bSendBuf, 16, ValueLen);
					break;
				case 0x4c:// 'L'
					if (ValueLen < 1)
					{
						throw new Exception("Build_PRO_RFCommand('L'): ValueLen < 1.!");
					}
					// Same sizing as 'F', e.g. ValueLen 10 gives MOD16(14) 16 and the default
					// length 29.
					bSendBuf[0] = (Byte)(13 + (MOD16(ValueLen + 4)));
					bSendBuf[6] = (Byte)(bSendBuf[0] - 11);
					bSendBuf[13] = (Byte)(ValueLen & 0xFF);
					Array.Copy(bValue, 0, bSendBuf, 16, ValueLen);
					break;
				case 0x54:// 'T'
					if (ValueLen != 2)
					{
						throw new Exception("Build_PRO_RFCommand('T'): ValueLen <> 2.!");
					}
					bSendBuf[13] = 3;
					bSendBuf[16] = 5;
					// The input is read big-endian, multiplied by 5 and written low byte first,
					// e.g. {0x01, 0x00} is 256, times 5 is 1280 = 0x0500, so 17 gets 0x00 and 18
					// gets 0x05.
					v = (bValue[0] << 8);
					v += (bValue[1]);

					v *= 5;
					bSendBuf[17] = (byte)(v & 0x00FF);
					bSendBuf[18] = (byte)((v >> 8) & 0x00FF);
					break;
				case 0xCB:// 'K8'
					if (ValueLen != 1)
					{
						throw new Exception("Build_PRO_RFCommand('K8'): ValueLen <> 1.!");
					}
					bSendBuf[13] = 1;
					bSendBuf[16] = bValue[0];
					break;
				case 0xD3:
					bSendBuf[13] = 1;
					bSendBuf[16] = 1;
					break;
				// These commands carry no value, so byte 13 stays 0 and filler starts at 16.
				case 0x45:
				case 0x49:
				case 0x51:
				case 0xD2:
				case 0xD4:
				case 0xD6:
					break;
				default:
					string sCmd;
					// A printable command byte appears in the message as its character, any other
					// as 0x plus two hex digits.
					if (cmd > 0x20 && cmd < 127)
					{
						sCmd = ((char)cmd).ToString();
					}
					else
					{
						sCmd = "0x" + hex0(cmd, 2);
					}
					throw new Exception("DOMCom2.Build_PRO_RFCommand() - Command: '" + sCmd + "' not found.!");
			}
			// batt is the index of the last frame byte. Bytes from the end of the value up to
			// batt-2 get filler 45, e.g. 'G' in a default frame fills 21..27.
			var batt = bSendBuf[0];
			byte FillByte;
			FillByte = 45;
			for (i = (16 + bSendBuf[13]); i < (batt - 1); i++)
			{
				bSendBuf[i] = FillByte;
			}
			v = (batt - 13);
			bData = new byte[v];
			v = 0;
			wCRC = 0x0000;
			// The CRC covers 14..batt-2 and lands low byte first at batt-1 and batt. bData holds
			// the same bytes plus the CRC, batt-13 bytes in all, so afterwards v is its last
			// index, e.g. 15 for 16 bytes.
			for (i = 14; i < (batt - 1); i++)
			{
				wCRC = M16C_crc16(bSendBuf[i], wCRC);
				bData[v++] = bSendBuf[i];
			}
			bCRC0 = (byte)(wCRC & 0x00ff);
			bCRC1 = (byte)((wCRC >> 8) & 0x00ff);
			bData[v++] = bCRC0;
			bData[v] = bCRC1; // over all data except SyncWord
			bSendBuf[batt - 1] = bCRC0;
			bSendBuf[batt] = bCRC1; // over all data except SyncWord
			if (cmd == 0x4E || cmd == 0x4F || cmd == 0x52 || cmd == 0xDA)
			{
				AES.Encrypt4(bData, AES.ProKey(true));
			}
			else if (v < 16)
			{
				// A v below 16 means bData is a single block.
				AES.Encrypt4(bData, strAESKey32);
			}
			else
			{
				//// Sendeblock ab 16 Byte Encodieren
				var d1 = new byte[16];
				// Longer data is encrypted one 16-byte slice at a time, e.g. 32 bytes gives v 31
				// and slices at 0 and 16.
				for (i = 0; i < v; i += 16)
				{
					for (var j = 0; j < 16; j++)
					{
						d1[j] = bData[i + j];
					}
					AES.Encrypt4(d1, strAESKey32);
					for (var j = 0; j < 16; j++)
					{
						bData[i + j] = d1[j];
					}
				}
			}
			v = 0;
			// The ciphertext, CRC included, replaces frame bytes 14..batt.
			for (i = 14; i <= batt; i++)
			{
				bSendBuf[i] = bData[v++];
			}
		}
	}
}
