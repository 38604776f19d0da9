using System;
using System.Linq;

namespace GenTrsData
{
    public struct SINGLE_ID
    {
        public byte[] ID;
        public byte TZ;
    };

        /// <summary>
        /// Data structur for the header configuration data of the transponder
        /// </summary>
        struct DB_DomHeaderConfiguration
        {
            /// <summary>
            /// DOM header data structure version: 0
            /// </summary>
            public byte ucHeaderVersion;
            /// <summary>
            /// Intelliconfiguration: Total access=0, Objekt access=1, TG access=2, TE access=3
            /// </summary>
            public byte ucIntelliConfig;
            /// <summary>
            /// TZ-Limiter: 0=off, 1=on
            /// </summary>
            public byte ucTZLimiter;
        };

        /// <summary>
        /// Data structur for the datfetime of the timezones
        /// </summary>
        struct DB_DateTimeStruct
        {
            public byte dd;
            public byte mm;
            public byte yy;
            public byte h;
            public byte m;
        };

        /// <summary>
        /// Data structur to defines the transponder record
        /// </summary>
        struct DB_TransponderRecordStruct
        {
            /// <summary>
            /// A byte describing the type of the transponder: not in use
            /// </summary>
            public byte ucTyp;

            /// <summary>
            /// 4 bytes of unique ID
            /// </summary>
            public byte[] ucUID;

            /// <summary>
            /// Authentification mode: 0=each cylinder, 1=per session
            /// </summary>
            public byte ucAuth;

            /// <summary>
            /// CNOB rights: 0=off, 1=normal, 2=special
            /// </summary>
            public byte ucCnobRight;

            /// <summary>
            /// Time band valid from data and time
            /// </summary>
            public DB_DateTimeStruct TValidFrom;

            /// <summary>
            /// Time band valid to data and time
            /// </summary>
            public DB_DateTimeStruct TValidTo;

            /// <summary>
            /// Special function: 0=normal, 1=one object per team 
            /// </summary>
            public byte ucSFunction;

            /// <summary>
            /// The time zone number: 1...32
            ///                       12...23= TGs 1...12
            ///                       24...31= TEs 1...8
            ///                       32     = card master code
            /// </summary>
            public byte ucTZ;
        };

        /// <summary>
        /// Data structur to define the dom header
        /// </summary>
        struct DB_DomHeaderStruct
        {
            /// <summary>
            /// header configuration
            /// </summary>
            public DB_DomHeaderConfiguration THeaderConfig;

            /// <summary>
            /// transponder record
            /// </summary>
            public DB_TransponderRecordStruct TTransponder;

            /// <summary>
            /// Object ID
            /// </summary>
            public byte[] ucObjectId;

            /// <summary>
            /// Indexed ID
            /// </summary>
            public byte[] ucIndexedId;
        }

        /// <summary>
        /// Wrapper class to handle all operations concerning the creation and management of DOM Transponders
        /// </summary>
        public class DOMTransponder
        {
            /// <summary>
            /// struct, which contains the actual Dom Headers specification
            /// </summary>
            DB_DomHeaderStruct myHeader;

            /// <summary>
            /// Query the version of the current software
            /// </summary>
            public string Version
            {
                get
                {
                    return "1.0";
                }
            }

            /// <summary>
            /// Constructor, which initializes the internal data
            /// </summary>
            public DOMTransponder()
            {
                this.myHeader = new DB_DomHeaderStruct();

                this.myHeader.THeaderConfig.ucHeaderVersion = 0;
                // Default is TE access (3) with no validity limit in practice (01.01.00 00:00 to
                // 31.12.99 23:50) and per-session authentication.
                this.myHeader.THeaderConfig.ucIntelliConfig = 3;
                this.myHeader.THeaderConfig.ucTZLimiter = 0;
                this.myHeader.TTransponder.TValidFrom.dd = 1;
                this.myHeader.TTransponder.TValidFrom.mm = 1;
                this.myHeader.TTransponder.TValidFrom.yy = 0;
                this.myHeader.TTransponder.TValidFrom.h = 0;
                this.myHeader.TTransponder.TValidFrom.m = 0;
                this.myHeader.TTransponder.TValidTo.dd = 31;
                this.myHeader.TTransponder.TValidTo.mm = 12;
                this.myHeader.TTransponder.TValidTo.yy = 99;
                this.myHeader.TTransponder.TValidTo.h = 23;
                this.myHeader.TTransponder.TValidTo.m = 50;
                this.myHeader.TTransponder.ucAuth = 1;
                this.myHeader.TTransponder.ucCnobRight = 0;
                this.myHeader.TTransponder.ucSFunction = 0;
                this.myHeader.TTransponder.ucTyp = 0;
                // TZ 32 is the card master code. This value is never written by
                // CreateDomHeaderFromTransponder.
                this.myHeader.TTransponder.ucTZ = 32;
                this.myHeader.TTransponder.ucUID = new byte[4];
                // UID defaults to FF FF FF FF until SetTransponder or a decoded header replaces
                // it.
                this.myHeader.TTransponder.ucUID[0] = 0xff;
                this.myHeader.TTransponder.ucUID[1] = 0xff;
                this.myHeader.TTransponder.ucUID[2] = 0xff;
                this.myHeader.TTransponder.ucUID[3] = 0xff;
                this.myHeader.ucIndexedId = new byte[2];
                MEMCLR(ref this.myHeader.ucIndexedId, 2);
                this.myHeader.ucObjectId = new byte[3];
                MEMCLR(ref this.myHeader.ucObjectId, 3);
            }

            /// <summary>
            /// Get method for the TZ limiter parameter
            /// </summary>
            /// <returns>the current TZ limiter parameter</returns>
            public byte GetTZLimiter()
            {
                return this.myHeader.THeaderConfig.ucTZLimiter;
            }

            /// <summary>
            /// Set method for the TZ limiter parameter
            /// </summary>
            /// <param name="newTZLimiter">the new TZ limiter parameter</param>
            /// <returns>0 if the new parameter was out of range, otherwise 1</returns>
            public byte SetTZLimiter(byte newTZLimiter)
            {
                // The limiter is a single bit in header byte 11.
                if (newTZLimiter > 1)
                    return 0;
                this.myHeader.THeaderConfig.ucTZLimiter = newTZLimiter;
                return 1;
            }

            /// <summary>
            /// Get method for the header version
            /// </summary>
            /// <returns>the current dom header version</returns>
            public byte GetHeaderVersion()
            {
                return this.myHeader.THeaderConfig.ucHeaderVersion;
            }

            /// <summary>
            /// Set method for the header version
            /// </summary>
            /// <param name="newHeaderVersion">the new header version </param>
            /// <returns>0 if the new parameter was out of range, otherwise 1</returns>
            public byte SetHeaderVersion(byte newHeaderVersion)
            {
                // The version has 3 bits in header byte 11, so 0..7 is accepted.
                if (newHeaderVersion > 7)
                    return 0;
                this.myHeader.THeaderConfig.ucHeaderVersion = newHeaderVersion;
                return 1;
            }

            /// <summary>
            /// Get method for the intelli configuration
            /// </summary>
            /// <returns>the current intelli configuration</returns>
            public byte GetIntelliConfig()
            {
                return this.myHeader.THeaderConfig.ucIntelliConfig;
            }

            /// <summary>
            /// Set method for the intelli configuration
            /// </summary>
            /// <param name="newIntelliConfig">the new intelli configuration</param>
            /// <returns>0 if the new parameter was out of range, otherwise 1</returns>
            public byte SetIntelliConfig(byte newIntelliConfig)
            {
                // Intelli config has 2 bits in header byte 11, so 0..3.
                if (newIntelliConfig > 3)
                    return 0;
                this.myHeader.THeaderConfig.ucIntelliConfig = newIntelliConfig;
                return 1;
            }

            /// <summary>
            /// set method for the valid from data and time
            /// </summary>
            /// <param name="Day">the day from: use 255 for loose ability</param>
            /// <param name="Month">the month from: use 255 for loose ability</param>
            /// <param name="Year">the year from: . Save both parameter => 255, only combined use is not a valid</param>
            /// <param name="Hour">the hour from: use 255 for loose ability</param>
            /// <param name="Minute">the minute from: use 255 for loose ability</param>
            /// <returns>0 if one of the new parameters was out of range, otherwise 1</returns>
            public byte SetValidFrom(byte Day, byte Month, byte Year, byte Hour, byte Minute)
            {
                byte cPara1, cPara2, cPara3, cPara4, cPara5;

                // Passing 255 in all five fields means no limit and skips the range checks. Any
                // mix of 255 and real values is still checked field by field.
                if (Day != 255 || Month != 255 || Year != 255 || Hour != 255 || Minute != 255)
                {
                    if (Day < 1 || Day > 31)
                        return 0;
                    if (Month < 1 || Month > 12)
                        return 0;
                    if (Year > 99)
                        return 0;
                    if (Hour > 23)
                        return 0;
                    // Only these eight minute values exist because the block stores minutes as a
                    // 3-bit index.
                    if (Minute != 0 &&
                        Minute != 10 &&
                        Minute != 15 &&
                        Minute != 20 &&
                        Minute != 30 &&
                        Minute != 40 &&
                        Minute != 45 &&
                        Minute != 50)
                        return 0;
                }


                cPara1 = Day;
                cPara2 = Month;
                cPara3 = Year;
                cPara4 = Hour;
                cPara5 = Minute;

                this.myHeader.TTransponder.TValidFrom.dd = cPara1;
                this.myHeader.TTransponder.TValidFrom.mm = cPara2;
                this.myHeader.TTransponder.TValidFrom.yy = cPara3;
                this.myHeader.TTransponder.TValidFrom.h = cPara4;
                this.myHeader.TTransponder.TValidFrom.m = cPara5;

                return 1;
            }

            /// <summary>
            /// get method for the valid from data and time
            /// </summary>
            /// <param name="Day">the day from: use 255 for loose ability</param>
            /// <param name="Month">the month from: use 255 for loose ability</param>
            /// <param name="Year">the year from: . Save both parameter => 255, only combined use is not a valid</param>
            /// <param name="Hour">the hour from: use 255 for loose ability</param>
            /// <param name="Minute">the minute from: use 255 for loose ability</param>
            public void GetValidFrom(ref byte Day, ref byte Month, ref byte Year, ref byte Hour, ref byte Minute)
            {
                Day = this.myHeader.TTransponder.TValidFrom.dd;
                Month = this.myHeader.TTransponder.TValidFrom.mm;
                Year = this.myHeader.TTransponder.TValidFrom.yy;
                Hour = this.myHeader.TTransponder.TValidFrom.h;
                Minute = this.myHeader.TTransponder.TValidFrom.m;
            }

            /// <summary>
            /// set method for the valid to data and time
            /// </summary>
            /// <param name="Day">the day to: use 255 for loose ability</param>
            /// <param name="Month">the month to: use 255 for loose ability</param>
            /// <param name="Year">the year to: . Save both parameter => 255, only combined use is not a valid</param>
            /// <param name="Hour">the hour to: use 255 for loose ability</param>
            /// <param name="Minute">the minute to: use 255 for loose ability</param>
            /// <returns>0 if one of the new parameters was out of range, otherwise 1</returns>
            public byte SetValidTo(byte Day, byte Month, byte Year, byte Hour, byte Minute)
            {
                byte cPara1, cPara2, cPara3, cPara4, cPara5;

                if (Day != 255 || Month != 255 || Year != 255 || Hour != 255 || Minute != 255)
                {
                    if (Day < 1 || Day > 31)
                        return 0;
                    if (Month < 1 || Month > 12)
                        return 0;
                    if (Year > 99)
                        return 0;
                    if (Hour > 23)
                        return 0;
                    if (Minute != 0 &&
                        Minute != 10 &&
                        Minute != 15 &&
                        Minute != 20 &&
                        Minute != 30 &&
                        Minute != 40 &&
                        Minute != 45 &&
                        Minute != 50)
                        return 0;
                }


                cPara1 = Day;
                cPara2 = Month;
                cPara3 = Year;
                cPara4 = Hour;
                cPara5 = Minute;

                this.myHeader.TTransponder.TValidTo.dd = cPara1;
                this.myHeader.TTransponder.TValidTo.mm = cPara2;
                this.myHeader.TTransponder.TValidTo.yy = cPara3;
                this.myHeader.TTransponder.TValidTo.h = cPara4;
                this.myHeader.TTransponder.TValidTo.m = cPara5;

                return 1;
            }

            /// <summary>
            /// get method for the valid to data and time
            /// </summary>
            /// <param name="Day">the day to: use 255 for loose ability</param>
            /// <param name="Month">the month to: use 255 for loose ability</param>
            /// <param name="Year">the year to: . Save both parameter => 255, only combined use is not a valid</param>
            /// <param name="Hour">the hour to: use 255 for loose ability</param>
            /// <param name="Minute">the minute to: use 255 for loose ability</param>
            public void GetValidTo(ref byte Day, ref byte Month, ref byte Year, ref byte Hour, ref byte Minute)
            {
                Day = this.myHeader.TTransponder.TValidTo.dd;
                Month = this.myHeader.TTransponder.TValidTo.mm;
                Year = this.myHeader.TTransponder.TValidTo.yy;
                Hour = this.myHeader.TTransponder.TValidTo.h;
                Minute = this.myHeader.TTransponder.TValidTo.m;
            }

            /// <summary>
            /// get method for the transponder authentification mode
            /// </summary>
            /// <returns>the current authentification mode</returns>
            public byte GetAuthMode()
            {
                return this.myHeader.TTransponder.ucAuth;
            }

            /// <summary>
            /// set method for the current transponder authentification mode
            /// </summary>
            /// <param name="newAuthMode">the new authentification mode</param>
            /// <returns>0 if the new parameters was out of range, otherwise 1</returns>
            public byte SetAuthMode(byte newAuthMode)
            {
                // Auth mode is bit 7 of header byte 15, so only 0 or 1.
                if (newAuthMode > 1)
                    return 0;
                this.myHeader.TTransponder.ucAuth = newAuthMode;
                return 1;
            }

            /// <summary>
            /// get method for the transponder special function
            /// </summary>
            /// <returns>the curent special function</returns>
            public byte GetSFunction()
            {
                // Internal 1 and 2 are exposed as the flag values 0x80 and 0x40. Any other stored
                // value, such as 3 read from a header, reads as 0.
                switch (this.myHeader.TTransponder.ucSFunction)
                {
                    case 1:
                        return 0x80;
                    case 2:
                        return 0x40;
                    default:
                        return 0;
                }
            }

            /// <summary>
            /// set method for the transponder special function
            /// </summary>
            /// <param name="newSFunction">the new special function</param>
            /// <returns>0 if the new transponder special function was out of range, otherwise 1</returns>
            public byte SetSFunction(byte newSFunction)
            {
                // The inverse of GetSFunction. Only 0, 0x80 and 0x40 are accepted, and they are
                // stored as the 2-bit codes 0, 1 and 2.
                switch (newSFunction)
                {
                    case 0:
                        this.myHeader.TTransponder.ucSFunction = 0;
                        break;
                    case 0x80:
                        this.myHeader.TTransponder.ucSFunction = 1;
                        break;
                    case 0x40:
                        this.myHeader.TTransponder.ucSFunction = 2;
                        break;
                    default:
                        return 0;
                }
                return 1;
            }

            /// <summary>
            /// get method for the transponder UID
            /// </summary>
            /// <param name="UID">the UID</param>
            public void GetTransponder(ref byte[] UID)
            {
                // The caller's array must hold at least 4 bytes. It is filled in place, not
                // replaced.
                UID[0] = this.myHeader.TTransponder.ucUID[0];
                UID[1] = this.myHeader.TTransponder.ucUID[1];
                UID[2] = this.myHeader.TTransponder.ucUID[2];
                UID[3] = this.myHeader.TTransponder.ucUID[3];
            }

            /// <summary>
            /// set method for the transponder UID
            /// </summary>
            /// <param name="UID">the new UID</param>
            public void SetTransponder(ref byte[] UID)
            {
                // The UID bytes are copied, so later changes to the caller's array do not affect
                // the header.
                this.myHeader.TTransponder.ucUID[0] = UID[0];
                this.myHeader.TTransponder.ucUID[1] = UID[1];
                this.myHeader.TTransponder.ucUID[2] = UID[2];
                this.myHeader.TTransponder.ucUID[3] = UID[3];
            }

            /// <summary>
            /// get method for the Object ID in the header
            /// </summary>
            /// <param name="OID_3bytes">the object id</param>
            public void GetObjectID(ref byte[] OID_3bytes)
            {
                // The caller's array must hold at least 3 bytes.
                OID_3bytes[0] = this.myHeader.ucObjectId[0];
                OID_3bytes[1] = this.myHeader.ucObjectId[1];
                OID_3bytes[2] = this.myHeader.ucObjectId[2];
            }

            /// <summary>
            /// set method for the Object ID in the header
            /// </summary>
            /// <param name="OID_3bytes">the object id</param>
            /// <returns>always 1</returns>
            public byte SetObjectID(ref byte[] OID_3bytes)
            {
                this.myHeader.ucObjectId[0] = OID_3bytes[0];
                this.myHeader.ucObjectId[1] = OID_3bytes[1];
                this.myHeader.ucObjectId[2] = OID_3bytes[2];

                return 1;
            }

            /// <summary>
            /// get method for the Indexed ID in the header
            /// </summary>
            /// <param name="IID_2bytes">the indexed id</param>
            public void GetIndexedID(ref byte[] IID_2bytes)
            {
                // The caller's array must hold at least 2 bytes.
                IID_2bytes[0] = this.myHeader.ucIndexedId[0];
                IID_2bytes[1] = this.myHeader.ucIndexedId[1];
            }

            /// <summary>
            /// set method for the Indexed ID in the header
            /// </summary>
            /// <param name="IID_2bytes">the new indexed id</param>
            /// <returns>0 if the parameter was out of range, otherwise 1</returns>
            public byte SetIndexedID(ref byte[] IID_2bytes)
            {
                // Byte 0 shares header byte 15 with the auth bit, so only 7 bits fit. The value is
                // limited to 0..124 here, not to the full 0..127.
                if (IID_2bytes[0] > 124)
                    return 0;

                this.myHeader.ucIndexedId[0] = IID_2bytes[0];
                this.myHeader.ucIndexedId[1] = IID_2bytes[1];

                return 1;
            }

            /// <summary>
            /// gets the full Transponder information out of the passed in header block
            /// </summary>
            /// <param name="pcDomHeaderBuffer">a header block taken from the transponder</param>
            public void GetTransponderFromDomHeader(ref byte[] pcDomHeaderBuffer)
            {
                DB_DomHeaderStruct sBlock;

                sBlock = new DB_DomHeaderStruct();

                // Byte 11 layout: version in bits 7..5, intelli config in bits 4..3, TZ limiter in
                // bit 2, special function in bits 1..0.
                sBlock.THeaderConfig.ucHeaderVersion = (byte)(pcDomHeaderBuffer[11] >> 5);
                sBlock.THeaderConfig.ucIntelliConfig = (byte)((pcDomHeaderBuffer[11] >> 3) & 0x03);
                sBlock.THeaderConfig.ucTZLimiter = (byte)((pcDomHeaderBuffer[11] >> 2) & 0x01);
                sBlock.TTransponder.ucSFunction = (byte)(pcDomHeaderBuffer[11] & 0x03);
                sBlock.ucIndexedId = new byte[2];
                // Byte 15 holds the auth mode in bit 7 and the low 7 bits of indexed ID byte 0.
                // This is why SetIndexedID limits byte 0.
                sBlock.ucIndexedId[0] = (byte)(pcDomHeaderBuffer[15] & 0x7f);
                sBlock.ucIndexedId[1] = (byte)(pcDomHeaderBuffer[2]);
                // Header fields are scattered across the block. The UID is in bytes 6, 3, 9, 1,
                // the object ID in 13, 8, 5, and the indexed ID in 15 and 2. This mapping must
                // stay mirrored in CreateDomHeaderFromTransponder.
                sBlock.TTransponder.ucAuth = (byte)(pcDomHeaderBuffer[15] >> 7);
                sBlock.ucObjectId = new byte[3];
                sBlock.ucObjectId[0] = (byte)(pcDomHeaderBuffer[13]);
                sBlock.ucObjectId[1] = (byte)(pcDomHeaderBuffer[8]);
                sBlock.ucObjectId[2] = (byte)(pcDomHeaderBuffer[5]);

                // A validity window that is all 0xFF in bytes 12, 10 and 4 means no "from" limit.
                // All five fields are then set to 255 to match the setter's convention.
                if (pcDomHeaderBuffer[12] == 0xff && pcDomHeaderBuffer[10] == 0xff && pcDomHeaderBuffer[4] == 0xff)
                {
                    sBlock.TTransponder.TValidFrom.dd = 255;
                    sBlock.TTransponder.TValidFrom.mm = 255;
                    sBlock.TTransponder.TValidFrom.yy = 255;
                    sBlock.TTransponder.TValidFrom.h = 255;
                    sBlock.TTransponder.TValidFrom.m = 255;
                }
                else
                {
                    // Byte 12 holds day-1 in its top 5 bits and the high 3 bits of month-1 in its
                    // low bits. Bit 7 of byte 10 holds the lowest bit of month-1, and its low 7
                    // bits hold the year.
                    sBlock.TTransponder.TValidFrom.dd = (byte)((pcDomHeaderBuffer[12] & 0xf8) >> 3);
                    sBlock.TTransponder.TValidFrom.mm = (byte)(((pcDomHeaderBuffer[12] & 0x07) << 1) | 
                                                               ((pcDomHeaderBuffer[10] & 0x80) >> 7));
                    sBlock.TTransponder.TValidFrom.yy = (byte)(pcDomHeaderBuffer[10] & 0x7f);
                    // Day and month are stored zero-based so that 31 days and 12 months fit in 5
                    // and 4 bits. For example, day 31 is stored as 30.
                    sBlock.TTransponder.TValidFrom.dd += 1;
                    sBlock.TTransponder.TValidFrom.mm += 1;
                    sBlock.TTransponder.TValidFrom.h = (byte)((pcDomHeaderBuffer[4] & 0xf8) >> 3);
                    // Minutes are a 3-bit index into the steps 0,10,15,20,30,40,45,50. These are
                    // the only minute values the setters accept.
                    sBlock.TTransponder.TValidFrom.m = (byte)(pcDomHeaderBuffer[4] & 0x07);
                    switch (sBlock.TTransponder.TValidFrom.m)
                    {
                        case 0:
                            sBlock.TTransponder.TValidFrom.m = 0;
                            break;
                        case 1:
                            sBlock.TTransponder.TValidFrom.m = 10;
                            break;
                        case 2:
                            sBlock.TTransponder.TValidFrom.m = 15;
                            break;
                        case 3:
                            sBlock.TTransponder.TValidFrom.m = 20;
                            break;
                        case 4:
                            sBlock.TTransponder.TValidFrom.m = 30;
                            break;
                        case 5:
                            sBlock.TTransponder.TValidFrom.m = 40;
                            break;
                        case 6:
                            sBlock.TTransponder.TValidFrom.m = 45;
                            break;
                        case 7:
                            sBlock.TTransponder.TValidFrom.m = 50;
                            break;
                    }
                }

                // Same layout as "from": "to" uses bytes 14, 7 and 0 in place of 12, 10 and 4.
                if (pcDomHeaderBuffer[14] == 0xff && pcDomHeaderBuffer[7] == 0xff && pcDomHeaderBuffer[0] == 0xff)
                {
                    sBlock.TTransponder.TValidTo.dd = 255;
                    sBlock.TTransponder.TValidTo.mm = 255;
                    sBlock.TTransponder.TValidTo.yy = 255;
                    sBlock.TTransponder.TValidTo.h = 255;
                    sBlock.TTransponder.TValidTo.m = 255;
                }
                else
                {
                    sBlock.TTransponder.TValidTo.dd = (byte)((pcDomHeaderBuffer[14] & 0xf8) >> 3);
                    sBlock.TTransponder.TValidTo.mm = (byte)(((pcDomHeaderBuffer[14] & 0x07) << 1) | 
                                                             ((pcDomHeaderBuffer[7] & 0x80) >> 7));
                    sBlock.TTransponder.TValidTo.yy = (byte)(pcDomHeaderBuffer[7] & 0x7f);
                    sBlock.TTransponder.TValidTo.dd += 1;
                    sBlock.TTransponder.TValidTo.mm += 1;
                    sBlock.TTransponder.TValidTo.h = (byte)((pcDomHeaderBuffer[0] & 0xf8) >> 3);
                    sBlock.TTransponder.TValidTo.m = (byte)(pcDomHeaderBuffer[0] & 0x07);
                    switch (sBlock.TTransponder.TValidTo.m)
                    {
                        case 0:
                            sBlock.TTransponder.TValidTo.m = 0;
                            break;
                        case 1:
                            sBlock.TTransponder.TValidTo.m = 10;
                            break;
                        case 2:
                            sBlock.TTransponder.TValidTo.m = 15;
                            break;
                        case 3:
                            sBlock.TTransponder.TValidTo.m = 20;
                            break;
                        case 4:
                            sBlock.TTransponder.TValidTo.m = 30;
                            break;
                        case 5:
                            sBlock.TTransponder.TValidTo.m = 40;
                            break;
                        case 6:
                            sBlock.TTransponder.TValidTo.m = 45;
                            break;
                        case 7:
                            sBlock.TTransponder.TValidTo.m = 50;
                            break;
                    }
                }
                sBlock.TTransponder.ucUID = new byte[4];
                sBlock.TTransponder.ucUID[0] = (byte)(pcDomHeaderBuffer[6]);
                sBlock.TTransponder.ucUID[1] = (byte)(pcDomHeaderBuffer[3]);
                sBlock.TTransponder.ucUID[2] = (byte)(pcDomHeaderBuffer[9]);
                sBlock.TTransponder.ucUID[3] = (byte)(pcDomHeaderBuffer[1]);

                // The whole header, including the UID, is replaced. The TZ, CNOB and type fields
                // are reset to 0 because the block does not carry them.
                this.myHeader = sBlock;
            }

            /// <summary>
            /// Creates a new DOM Header out of the already set transponder infromation
            /// </summary>
            /// <param name="pcDomHeaderBuffer">the byte array, where the transponder header shells be written</param>
            /// <returns>0 if an error occured, otherwise 1</returns>
            public byte CreateDomHeaderFromTransponder(ref byte[] pcDomHeaderBuffer)
            {
                // sBlock is a struct copy, so the day and month decrements below do not change
                // myHeader. The arrays inside it are still shared references.
                DB_DomHeaderStruct sBlock = this.myHeader;

                // Only header version 0 can be encoded, even though SetHeaderVersion accepts
                // values up to 7.
                if (sBlock.THeaderConfig.ucHeaderVersion != 0)
                    return 0;

                // The buffer is cleared first because the validity bytes are built with |=. It
                // must hold at least 16 bytes.
                MEMCLR(ref pcDomHeaderBuffer, 16);

                //Header config
                pcDomHeaderBuffer[11] = (byte)((sBlock.THeaderConfig.ucHeaderVersion & 0x07) << 5 |
                                              (sBlock.THeaderConfig.ucIntelliConfig & 0x03) << 3 |
                                              (sBlock.THeaderConfig.ucTZLimiter & 0x01) << 2 |
                                              (sBlock.TTransponder.ucSFunction & 0x03));
                //Index ID
                pcDomHeaderBuffer[15] = (byte)((sBlock.ucIndexedId[0] & 0x7f) | (sBlock.TTransponder.ucAuth << 7));
                pcDomHeaderBuffer[2] = (byte)(sBlock.ucIndexedId[1]);
                //Object ID
                pcDomHeaderBuffer[13] = (byte)(sBlock.ucObjectId[0]);
                pcDomHeaderBuffer[8] = (byte)(sBlock.ucObjectId[1]);
                pcDomHeaderBuffer[5] = (byte)(sBlock.ucObjectId[2]);
                //Validity
                if (sBlock.TTransponder.TValidFrom.dd == 255)
                {
                    pcDomHeaderBuffer[12] = 0xff;
                    pcDomHeaderBuffer[10] = 0xff;
                    pcDomHeaderBuffer[4] = 0xff;
                }
                else
                {
                    //Von
                    sBlock.TTransponder.TValidFrom.dd -= 1;
                    sBlock.TTransponder.TValidFrom.mm -= 1;
                    pcDomHeaderBuffer[12] |= (byte)((sBlock.TTransponder.TValidFrom.dd << 3) |
                                                    ((sBlock.TTransponder.TValidFrom.mm & 0x0e) >> 1));
                    pcDomHeaderBuffer[10] |= (byte)((sBlock.TTransponder.TValidFrom.mm & 0x01) << 7);
                    pcDomHeaderBuffer[10] |= (byte)(sBlock.TTransponder.TValidFrom.yy & 0x7f);
                    pcDomHeaderBuffer[4] |= (byte)(sBlock.TTransponder.TValidFrom.h << 3);
                    // A minute outside the eight steps, including 255, makes the method return 0
                    // with the buffer already partly written.
                    switch (sBlock.TTransponder.TValidFrom.m)
                    {
                        case 0:
                            break;
                        case 10:
                            pcDomHeaderBuffer[4] |= 1;
                            break;
                        case 15:
                            pcDomHeaderBuffer[4] |= 2;
                            break;
                        case 20:
                            pcDomHeaderBuffer[4] |= 3;
                            break;
                        case 30:
                            pcDomHeaderBuffer[4] |= 4;
                            break;
                        case 40:
                            pcDomHeaderBuffer[4] |= 5;
                            break;
                        case 45:
                            pcDomHeaderBuffer[4] |= 6;
                            break;
                        case 50:
                            pcDomHeaderBuffer[4] |= 7;
                            break;
                        default:
                            return 0;
                    }
                }
                if (sBlock.TTransponder.TValidTo.dd == 255)
                {
                    pcDomHeaderBuffer[14] = 0xff;
                    pcDomHeaderBuffer[7] = 0xff;
                    pcDomHeaderBuffer[0] = 0xff;
                }
                else
                {
                    //Bis
                    sBlock.TTransponder.TValidTo.dd -= 1;
                    sBlock.TTransponder.TValidTo.mm -= 1;
                    pcDomHeaderBuffer[14] |= (byte)((sBlock.TTransponder.TValidTo.dd << 3) |
                                                    ((sBlock.TTransponder.TValidTo.mm & 0x0e) >> 1));
                    pcDomHeaderBuffer[7] |= (byte)((sBlock.TTransponder.TValidTo.mm & 0x01) << 7);
                    pcDomHeaderBuffer[7] |= (byte)(sBlock.TTransponder.TValidTo.yy & 0x7f);
                    pcDomHeaderBuffer[0] |= (byte)(sBlock.TTransponder.TValidTo.h << 3);
                    switch (sBlock.TTransponder.TValidTo.m)
                    {
                        case 0:
                            break;
                        case 10:
                            pcDomHeaderBuffer[0] |= 1;
                            break;
                        case 15:
                            pcDomHeaderBuffer[0] |= 2;
                            break;
                        case 20:
                            pcDomHeaderBuffer[0] |= 3;
                            break;
                        case 30:
                            pcDomHeaderBuffer[0] |= 4;
                            break;
                        case 40:
                            pcDomHeaderBuffer[0] |= 5;
                            break;
                        case 45:
                            pcDomHeaderBuffer[0] |= 6;
                            break;
                        case 50:
                            pcDomHeaderBuffer[0] |= 7;
                            break;
                        default:
                            return 0;
                    }
                }
                //transponder Id
                pcDomHeaderBuffer[6] = (byte)(sBlock.TTransponder.ucUID[0]);
                pcDomHeaderBuffer[3] = (byte)(sBlock.TTransponder.ucUID[1]);
                pcDomHeaderBuffer[9] = (byte)(sBlock.TTransponder.ucUID[2]);
                pcDomHeaderBuffer[1] = (byte)(sBlock.TTransponder.ucUID[3]);

                return 1;
            }

            /// <summary>
            /// Zeroes the first len bytes. The array must be at least len long.
            /// </summary>
            private void MEMCLR(ref byte[] bBuf, long len)
            {
                long lPos;

                for (lPos = 0; lPos < len; lPos++)
                    bBuf[lPos] = 0x00;
            }

            public byte CreateSingleIDsBlock(SINGLE_ID[] SINGLE_ID, ref byte[] pcBlockBuffer, byte cBlockNum, byte[] cTransponderUID)
            {
                byte cReadpos = 0;
                byte i;

                // Five entries fill bytes 0..14. Byte 15 is left for the checksum, so the buffer
                // must hold at least 16 bytes and SINGLE_ID at least 5 entries, each with an ID of
                // at least 3 bytes.
                for (i = 0; i < 5; i++)
                {
                    // Valid TZ is 1..32.
                    if (SINGLE_ID[i].TZ == 0 || SINGLE_ID[i].TZ > 32)
                        return 0;

                    // Each entry takes 3 bytes: TZ-1 in the top 5 bits and the low 3 bits of
                    // ID[0], then ID[1] and ID[2]. For example TZ=1 with ID[0]=0x05 gives 0x05,
                    // and TZ=32 gives 0xF8 plus the ID bits.
                    pcBlockBuffer[cReadpos++] = (byte)(((SINGLE_ID[i].TZ - 1) << 3) | (SINGLE_ID[i].ID[0] & (byte)0x07));
                    pcBlockBuffer[cReadpos++] = (byte)(SINGLE_ID[i].ID[1]);
                    pcBlockBuffer[cReadpos++] = (byte)(SINGLE_ID[i].ID[2]);
                }

                /* calculate crc */
                pcBlockBuffer[15] = Crc(pcBlockBuffer, 120);

                /* scramble transponder UID */
                pcBlockBuffer[0] ^= cTransponderUID[0];
                pcBlockBuffer[1] ^= cTransponderUID[1];
                pcBlockBuffer[2] ^= cTransponderUID[2];
                pcBlockBuffer[3] ^= cTransponderUID[3];

                /* scramble block Number */
                pcBlockBuffer[15] ^= cBlockNum;

                return 1;
            }

            public byte CreateGroupIDsBlock(byte[] GROUPID_TZ, ref byte[] pcBlockBuffer, byte cBlockNum, byte[] cTransponderUID)
            {
                byte cReadpos = 0;
                byte cWritepos = 0;
                byte i;

                for (i = 0; i < 20; i++)
                {
                    // All 20 entries are checked before any are changed, but a value over 32 found
                    // partway through returns 0 after the earlier entries have already been
                    // converted.
                    if (GROUPID_TZ[i] > 32)
                        return 0;
                    // Zero stays 0x00 and marks an empty slot. Values 1..32 become 0x20|(n-1), so
                    // a used slot always has bit 5 set; for example n=1 gives 0x20 and n=32 gives
                    // 0x3F.
                    if (GROUPID_TZ[i] != 0)
                    {
                        // This changes the caller's GROUPID_TZ array in place. Calling the method
                        // twice with the same array encodes the values twice.
                        GROUPID_TZ[i] -= 1;
                        GROUPID_TZ[i] |= 0x20;
                    }
                }

                //Convert GRP-ID from 6-bit to 8-bit format
                
                for (i = 0; i < 5; i++)
                {
                    // Four 6-bit values are packed into 3 bytes, MSB first: aaaaaabb bbbbcccc
                    // ccdddddd. 20 values give 15 bytes, filling bytes 0..14.
                    pcBlockBuffer[cWritepos++] = (byte)(((GROUPID_TZ[cReadpos] & 0x3f) << 2) | 
                                                        ((GROUPID_TZ[cReadpos + 1] & 0x30) >> 4));
                    pcBlockBuffer[cWritepos++] = (byte)(((GROUPID_TZ[cReadpos + 1] & 0x0f) << 4) | 
                                                        ((GROUPID_TZ[cReadpos + 2] & 0x3c) >> 2));
                    pcBlockBuffer[cWritepos++] = (byte)(((GROUPID_TZ[cReadpos + 2] & 0x03) << 6) | 
                                                        (GROUPID_TZ[cReadpos + 3] & 0x3f));
                    cReadpos += 4;
                }

                /* calculate crc */
                pcBlockBuffer[15] = Crc(pcBlockBuffer, 120);

                /* scramble transponder UID */
                pcBlockBuffer[0] ^= cTransponderUID[0];
                pcBlockBuffer[1] ^= cTransponderUID[1];
                pcBlockBuffer[2] ^= cTransponderUID[2];
                pcBlockBuffer[3] ^= cTransponderUID[3];

                /* scramble block Number */
                pcBlockBuffer[15] ^= cBlockNum;

                return 1;
            }

            /// <summary>
            /// CRC-8 over the first Len bits, MSB first, polynomial 0x1D, initial value 0xFF, no
            /// final XOR. Len is a bit count, so 120 covers bytes 0..14 and the result goes into
            /// byte 15.
            /// </summary>
            private byte Crc(byte[] Buf, byte Len)
	        {
                byte	Data, ubCrc, ubMask;
                byte    i;

                Data = Buf[0];
	            ubCrc = 0xFF;

                for (i = 1; i <= Len; i++) 
                {
                    if(((Data ^ ubCrc) & 0x80) > 0)
                      ubMask = 0x1D;
                    else
                      ubMask = 0x00;
                    ubCrc = (byte) (ubCrc << 1);
                    ubCrc = (byte) (ubCrc ^ ubMask);
                    Data =  (byte)(Data << 1);
                    // After every 8th bit the next byte is loaded, so with Len=120 the last load
                    // reads Buf[15], but its bits are never shifted in. Only bytes 0..14 affect
                    // the result.
                    if ((i & 0x07) == 0)
                        Data = Buf[i >> 3];
                }
		
                return (ubCrc);
	        }
        }
}
