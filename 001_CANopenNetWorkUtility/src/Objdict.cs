/*
 * Holds shared CANopen definitions: enums for access rights, object codes and data types, constant
 * codes, and three lookup tables filled by the init_ methods. The two formatValue overloads
 * convert between user text and raw little-endian bytes for each DataType. One checks range and
 * encodes text into bytes for a write, and the other decodes bytes copied from unmanaged memory
 * back into text. CanTreeNode.CheckError calls the first overload only to test whether a value
 * fits its type.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Collections;
using System.Runtime.InteropServices;
using System.Data;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// Static helper class; its tables are empty until the matching init_ method has been called
    /// once.
    /// </summary>
    public class Objdict
    {

        /// <summary>
        /// Process-wide flags shared by every user of Objdict; nothing in this class reads or sets
        /// them.
        /// </summary>
        public static bool dirty = false;
        public static bool nodeViewChange = false;

        //the CAN networker monitoring mode 
        public enum NetWorkManger
        {
            None = 0,
            HeartBeat = 1,
            NodeGuard = 2
        };

        //types of all nodes in CANopen network
        public enum WhoAmI
        {
            Slave = 0,
            Master
        };

        //types of Var Access
        public enum Access
        {
            Constant = 0,
            Read_Only,
            Read_Write,
            Write_Only,
            None
        };

        //object codes of the tree nodes, compared with var_Type
        public enum TreeNodeType
        {
            variable = VAR,
            array = ARRAY,
            record = RECORD
        };

        //types of Objects' value
        public enum ComType
        {
            SDO_SERVER = 0,
            SDO_CLIENT,
            RPTO,
            TPDO,
            OTHER

        };

        //array of basic var data types
        public static string[] baseVarDataType = { "BOOLEAN", "INTEGER8", "INTEGER16", "INTEGER24","INTEGER32","INTEGER40","INTEGER48","INTEGER56","INTEGER64","UNSIGNED8","UNSIGNED16","UNSIGNED24",
                                       "UNSIGNED32","UNSIGNED40","UNSIGNED48","UNSIGNED56","UNSIGNED64","REAL32","REAL64","VISIBLE_STRING"};

        //types of network varibles
        public const int DOMAIN = 0x02;
        public const int ARRAY = 0x08;
        public const int VAR = 0x07;
        public const int RECORD = 0x09;
        public const int NONE = 0x00;

        public const int MAX_BUFSIZE = 4096;
        public const int BUF_OK = 0;
        public const int BUF_OVERRUN = 1;
        public const int BUF_EMPTY = 2;

        //basic var data types
        public enum DataType
        {
            BOOLEAN = 1,
            INTEGER8,              /* Signed 8-bit integer                    */
            INTEGER16,             /* Signed 16-bit integer                   */
            INTEGER32,             /* Signed 32-bit integer                   */
            UNSIGNED8,             /* Unsigned 8-bit integer                  */
            UNSIGNED16,            /* Unsigned 16-bit integer                 */
            UNSIGNED32,            /* Unsigned 32-bit integer                 */
            REAL32,                /* Real number                             */
            VISIBLE_STRING,        /* Array of UNSIGNED8                      */

            //CANopen Standard
            INTEGER24     =  0x10,
            REAL64        =  0x11,
            INTEGER40     =  0x12,
            INTEGER48     =  0x13,
            INTEGER56     =  0x14,
            INTEGER64     =  0x15,
            UNSIGNED24    =  0x16,
            UNSIGNED40    =  0x18,
            UNSIGNED48    =  0x19,
            UNSIGNED56    =  0x1A,
            UNSIGNED64    =  0x1B
        };  


        public static System.Collections.Hashtable DataType_Hashtable = new Hashtable();
        public static System.Collections.Hashtable DataType_Lenth_Hashtable = new Hashtable();
        public static System.Collections.Hashtable ErrorCode_Hashtable = new Hashtable();

        public const string subIndex0Name = "000-Number of Entries";


        //default val by VarDataType
        public static object subIndexDefaultValue(int datatype)
        {
            switch (datatype)
            {
                case 0:
                    return true;
                case (int)DataType.BOOLEAN:
                case (int)DataType.INTEGER8:
                case (int)DataType.INTEGER16:
                case (int)DataType.INTEGER32:
                case (int)DataType.UNSIGNED8:
                case (int)DataType.UNSIGNED16:
                case (int)DataType.UNSIGNED32:
                    return 0;

                default:
                    return 0;
            }
        }


        //格式IO数据
        public static byte[] formatValue(string str, byte pdatatype, ref byte datalen)
        {
            if (CanPortManger.IsNumber(str) == false)
            {
                // Non-numeric text is only accepted for VISIBLE_STRING.
                if (pdatatype == (byte)DataType.VISIBLE_STRING)
                {
                    // Only the last eight characters are kept, e.g. "ABCDEFGHIJ" becomes
                    // "CDEFGHIJ".
                    if (str.Length > 0x8)
                    {
                        str = str.Substring(str.Length - 0x8);
                    }
                    // The length is counted in bytes of the system default encoding, which can
                    // exceed the character count for non-ASCII text.
                    datalen = (byte)Encoding.Default.GetByteCount(str);
                    return Encoding.Default.GetBytes(str);
                }
                return null;
            }
            // The double serves only for range tests; each case converts the original string again
            // to its own integer type, so a fractional value such as "1.5" makes Convert throw and
            // ends in the catch.
            double dValue = Convert.ToDouble(str);
            try
            {
                switch ((DataType)pdatatype)
                {
                    case DataType.BOOLEAN:
                        {
                            datalen = 1;
                            // Only 0 and 1 are accepted.
                            if ((dValue == 0) || (dValue == 1))
                            {
                                byte[] b = { Convert.ToByte(dValue) };
                                return b;
                            }
                            break;
                        }
                    case DataType.INTEGER16:
                        {
                            datalen = 2;
                            if ((dValue >= -32768) && (dValue <= 32767))
                            {
                                return BitConverter.GetBytes(Convert.ToInt16(str));
                            }
                            break;
                        }
                    case DataType.INTEGER24:
                        {
                            datalen = 3;
                            // Odd-sized types are range-checked to their bit width but encoded in
                            // the next larger C# type, so the array is longer than datalen; e.g.
                            // INTEGER24 -1 returns four bytes with datalen 3, and the caller
                            // should use only the first datalen bytes.
                            if ((dValue >= -Math.Pow(2, 23)) && (dValue <= Math.Pow(2, 23) - 1))
                            {
                                return BitConverter.GetBytes(Convert.ToInt32(str));
                            }
                            break;
                        }
                    case DataType.INTEGER32:
                        {
                            datalen = 4;
                            if ((dValue >= -2147483648d) && (dValue <= 2147483647d))
                            {
                                return BitConverter.GetBytes(Convert.ToInt32(str));
                            }
                            break;
                        }
                    case DataType.INTEGER40:
                        {
                            datalen = 5;
                            if ((dValue >= -Math.Pow(2, 39)) && (dValue <= Math.Pow(2, 39) - 1))
                            {
                                return BitConverter.GetBytes(Convert.ToInt64(str));
                            }
                            break;
                        }
                    case DataType.INTEGER48:
                        {
                            datalen = 6;
                            if ((dValue >= -Math.Pow(2, 47)) && (dValue <= Math.Pow(2, 47) - 1))
                            {
                                return BitConverter.GetBytes(Convert.ToInt64(str));
                            }
                            break;
                        }
                    case DataType.INTEGER56:
                        {
                            datalen = 7;
                            if ((dValue >= -Math.Pow(2, 55)) && (dValue <= Math.Pow(2, 55) - 1))
                            {
                                return BitConverter.GetBytes(Convert.ToInt64(str));
                            }
                            break;
                        }

                    case DataType.INTEGER64:
                        {
                            datalen = 8;
                            // The bounds are double literals, so values just beyond the Int64
                            // range can pass the test; Convert.ToInt64 then throws and the catch
                            // returns null.
                            if ((dValue >= -9.223372036854776E+18) && (dValue <= 9.223372036854776E+18))
                            {
                                return BitConverter.GetBytes(Convert.ToInt64(str));
                            }
                            break;
                        }
                    case DataType.INTEGER8:
                        {
                            datalen = 1;
                            if ((dValue >= -128) && (dValue <= 127))
                            {
                                // The sbyte is widened to short, so two bytes come back with
                                // datalen 1.
                                return BitConverter.GetBytes((short)Convert.ToSByte(str));
                            }
                            break;
                        }
                    case DataType.VISIBLE_STRING:
                        {
                            // A numeric string with VISIBLE_STRING type reaches this case; its
                            // length counts characters and no eight-character limit applies.
                            datalen = (byte)str.Length;
                            return Encoding.Default.GetBytes(str);
                        }
                    // REAL32 and REAL64 have no range test; text the conversion rejects ends in
                    // the catch.
                    case DataType.REAL32:
                        {
                            datalen = 4;
                            return BitConverter.GetBytes(Convert.ToSingle(str));
                        }
                    case DataType.REAL64:
                        {
                            datalen = 8;
                            return BitConverter.GetBytes(Convert.ToDouble(str));
                        }
                    case DataType.UNSIGNED8:
                        {
                            datalen = 1;
                            if ((dValue >= 0) && (dValue <= 0xff))
                            {
                                // As with INTEGER8, the byte goes out as a two-byte short while
                                // datalen is 1.
                                return BitConverter.GetBytes((short)Convert.ToByte(str));
                            }
                            break;
                        }
                    case DataType.UNSIGNED16:
                        {
                            datalen = 2;
                            if ((dValue >= 0) && (dValue <= 0xffff))
                            {
                                return BitConverter.GetBytes(Convert.ToUInt16(str));
                            }
                            break;
                        }
                    case DataType.UNSIGNED24:
                        {
                            datalen = 3;
                            if ((dValue >= 0) && (dValue <= Math.Pow(2, 24) - 1))
                            {
                                return BitConverter.GetBytes(Convert.ToUInt32(str));
                            }
                            break;
                        }
                    case DataType.UNSIGNED32:
                        {
                            datalen = 4;
                            if ((dValue >= 0) && (dValue <= 0xffffffff))
                            {
                                return BitConverter.GetBytes(Convert.ToUInt32(str));
                            }
                            break;
                        }
                    case DataType.UNSIGNED40:
                        {
                            datalen = 5;
                            if ((dValue >= 0) && (dValue <= Math.Pow(2, 40) - 1))
                            {
                                return BitConverter.GetBytes(Convert.ToUInt64(str));
                            }
                            break;
                        }
                    case DataType.UNSIGNED48:
                        {
                            datalen = 6;
                            if ((dValue >= 0) && (dValue <= Math.Pow(2, 48) - 1))
                            {
                                return BitConverter.GetBytes(Convert.ToUInt64(str));
                            }
                            break;
                        }
                    case DataType.UNSIGNED56:
                        {
                            datalen = 7;
                            if ((dValue >= 0) && (dValue <= Math.Pow(2, 56) - 1))
                            {
                                return BitConverter.GetBytes(Convert.ToUInt64(str));
                            }
                            break;
                        }
                    case DataType.UNSIGNED64:
                        {
                            datalen = 8;
                            // The upper bound is the double nearest 2^64; Convert.ToUInt64 throws
                            // on anything larger and the catch returns null.
                            if ((dValue >= 0) && (dValue <= 1.8446744073709552E+19))
                            {
                                return BitConverter.GetBytes(Convert.ToUInt64(str));
                            }
                            break;
                        }

                    default: break;
                }
            }
            catch
            {
                return null;

            }
            return null;
        }


        /// <summary>
        /// Decodes pdatalen bytes at pdata into text for the given type, or returns null for an
        /// unhandled type code. The pointer must address readable memory for at least the widened
        /// length chosen below.
        /// </summary>
        public static string formatValue(IntPtr pdata, byte pdatatype, uint pdatalen)
        {

            // BitConverter needs a full 4- or 8-byte buffer, so 3 is widened to 4 and 5 to 7 are
            // widened to 8; e.g. an INTEGER40 read with length 5 copies 8 bytes and decodes them
            // as Int64.
            if (pdatatype != (byte)DataType.VISIBLE_STRING)
            {
                if (pdatalen == 3)
                {
                    pdatalen = 4;
                }
                else if (pdatalen == 5 || pdatalen == 6 || pdatalen == 7)
                {
                    pdatalen = 8;
                }
            }

            byte[] databuffer = new byte[pdatalen];
            Marshal.Copy(pdata, databuffer, 0, (int)pdatalen);
            switch ((DataType)pdatatype)
            {
                case DataType.BOOLEAN:
                    {
                        // Any non-zero first byte reads as "1".
                        if (BitConverter.ToBoolean(databuffer, 0) == true)
                        {
                            return "1";
                        }
                        else
                        {
                            return "0";
                        }
                    }

                case DataType.INTEGER16: return BitConverter.ToInt16(databuffer, 0).ToString();
                // INTEGER24 shares the Int32 decode and INTEGER40 to 56 share the Int64 decode;
                // the extra copied bytes form the high part of the result.
                case DataType.INTEGER24:
                case DataType.INTEGER32: return BitConverter.ToInt32(databuffer, 0).ToString();
                case DataType.INTEGER40:
                case DataType.INTEGER48:
                case DataType.INTEGER56:
                case DataType.INTEGER64: return BitConverter.ToInt64(databuffer, 0).ToString();
                case DataType.INTEGER8: return ((sbyte)databuffer[0]).ToString();

                case DataType.VISIBLE_STRING:
                    {
                        // Strings are decoded as ASCII over exactly pdatalen bytes, while the
                        // encoding overload writes them with the system default encoding.
                        ASCIIEncoding Asc = new ASCIIEncoding();
                        return Asc.GetString(databuffer, 0, (int)pdatalen);


                    }


                case DataType.REAL32: return BitConverter.ToSingle(databuffer, 0).ToString();
                case DataType.REAL64: return BitConverter.ToDouble(databuffer, 0).ToString();
                case DataType.UNSIGNED8: return databuffer[0].ToString();
                case DataType.UNSIGNED16: return BitConverter.ToUInt16(databuffer, 0).ToString();
                case DataType.UNSIGNED24:
                case DataType.UNSIGNED32: return BitConverter.ToUInt32(databuffer, 0).ToString();
                case DataType.UNSIGNED40:
                case DataType.UNSIGNED48:
                case DataType.UNSIGNED56:
                case DataType.UNSIGNED64: return BitConverter.ToUInt64(databuffer, 0).ToString();

                default: break;
            }
            return null;
        }


        /// <summary>
        /// Maps each type name to its DataType code written as hex text, e.g. "INTEGER24" to "10"
        /// for 0x10 and "UNSIGNED56" to "1A". Hashtable.Add throws on a duplicate key, so a second
        /// call throws.
        /// </summary>
        public static void init_DataType_Hashtable()
        {
            DataType_Hashtable.Add("BOOLEAN", "1");
            DataType_Hashtable.Add("INTEGER8", "2");
            DataType_Hashtable.Add("INTEGER16", "3");
            DataType_Hashtable.Add("INTEGER32", "4");
            DataType_Hashtable.Add("UNSIGNED8", "5");
            DataType_Hashtable.Add("UNSIGNED16", "6");
            DataType_Hashtable.Add("UNSIGNED32", "7");
            DataType_Hashtable.Add("REAL32", "8");
            DataType_Hashtable.Add("VISIBLE_STRING", "9");
            DataType_Hashtable.Add("INTEGER24", "10");
            DataType_Hashtable.Add("INTEGER40", "12");
            DataType_Hashtable.Add("INTEGER48", "13");
            DataType_Hashtable.Add("INTEGER56", "14");
            DataType_Hashtable.Add("INTEGER64", "15");
            DataType_Hashtable.Add("REAL64", "11");
            DataType_Hashtable.Add("UNSIGNED24", "16");
            DataType_Hashtable.Add("UNSIGNED40", "18");
            DataType_Hashtable.Add("UNSIGNED48", "19");
            DataType_Hashtable.Add("UNSIGNED56", "1A");
            DataType_Hashtable.Add("UNSIGNED64", "1B");
        }

        /// <summary>
        /// Maps each type name to its bit width written as two hex digits, e.g. "INTEGER16" to "10"
        /// for 16 bits and "REAL64" to "40" for 64. VISIBLE_STRING has no entry, so a lookup for it
        /// returns null. A second call throws, as with the other init methods.
        /// </summary>
        public static void init_DataType_Lenth_Hashtable()
        {
            DataType_Lenth_Hashtable.Add("BOOLEAN", "08");
            DataType_Lenth_Hashtable.Add("INTEGER8", "08");
            DataType_Lenth_Hashtable.Add("INTEGER16", "10");
            DataType_Lenth_Hashtable.Add("INTEGER24", "18");
            DataType_Lenth_Hashtable.Add("INTEGER32", "20");
            DataType_Lenth_Hashtable.Add("INTEGER40", "28");
            DataType_Lenth_Hashtable.Add("INTEGER56", "38");
            DataType_Lenth_Hashtable.Add("INTEGER48", "30");
            DataType_Lenth_Hashtable.Add("INTEGER64", "40");
            DataType_Lenth_Hashtable.Add("UNSIGNED8", "08");
            DataType_Lenth_Hashtable.Add("UNSIGNED16", "10");
            DataType_Lenth_Hashtable.Add("UNSIGNED32", "20");
            DataType_Lenth_Hashtable.Add("REAL32", "20");
            DataType_Lenth_Hashtable.Add("REAL64", "40");
            DataType_Lenth_Hashtable.Add("UNSIGNED24", "18");
            DataType_Lenth_Hashtable.Add("UNSIGNED40", "28");
            DataType_Lenth_Hashtable.Add("UNSIGNED48", "30");
            DataType_Lenth_Hashtable.Add("UNSIGNED56", "38");
            DataType_Lenth_Hashtable.Add("UNSIGNED64", "40");
        }

        /// <summary>
        /// Maps uint codes to messages: SDO abort codes (0x05..., 0x06..., 0x08...), library result
        /// codes (0x2510...) and emergency error codes (0x1000 to 0xFF00). The keys are boxed uint,
        /// so a lookup must pass a uint, because an int key with the same value does not match. A
        /// second call throws on the first duplicate key.
        /// </summary>
        public static void init_ErrorCode_Hashtable()
        {
            ErrorCode_Hashtable.Add(0u, "SUCCESS");
            ErrorCode_Hashtable.Add(0x06010000u, "Unsupported access to an object");
            ErrorCode_Hashtable.Add(0x06010001u, "Attempt to read a write-only object");
            ErrorCode_Hashtable.Add(0x06010002u, "Attempt to write a read-only object");
            ErrorCode_Hashtable.Add(0x06020000u, "Object does not exist in the object dictionary");
            ErrorCode_Hashtable.Add(0x06040041u, "Object cannot be mapped to the PDO");
            ErrorCode_Hashtable.Add(0x06040042u, "The number and length of the objects to be mapped would exceed PDO length");
            ErrorCode_Hashtable.Add(0x06040043u, "General parameter incompatibility");
            ErrorCode_Hashtable.Add(0x06040047u, "General internal incompatibility in the device");
            ErrorCode_Hashtable.Add(0x06060000u, "Access failed due to hardware error");
            ErrorCode_Hashtable.Add(0x06070010u, "Data type does not match, length of service parameter does not match");
            ErrorCode_Hashtable.Add(0x06070012u, "Data type does not match. Length of service parameter is too high");
            ErrorCode_Hashtable.Add(0x06070013u, "Data type does not match. Length of service parameter is too low");
            ErrorCode_Hashtable.Add(0x06090030u, "Value range of parameter exceeded (write access only)");
            ErrorCode_Hashtable.Add(0x06090011u, "Subindex does not exist");
            ErrorCode_Hashtable.Add(0x06090031u, "Value of parameter written too hight");
            ErrorCode_Hashtable.Add(0x06090032u, "Value of parameter written too low");
            ErrorCode_Hashtable.Add(0x06090036u, "Maximum value is less than the minimum value");
            ErrorCode_Hashtable.Add(0x05030000u, "Toggle bit not alternated");
            ErrorCode_Hashtable.Add(0x05040000u, "SDO protocol timed out");
            ErrorCode_Hashtable.Add(0x05040001u, "Client/server command specifier not valid or unknown");
            ErrorCode_Hashtable.Add(0x05040002u, "Invalid block size (block mode)");
            ErrorCode_Hashtable.Add(0x05040003u, "Invalid sequence number (block mode)");
            ErrorCode_Hashtable.Add(0x05040004u, "CRC error (block mode)");
            ErrorCode_Hashtable.Add(0x05040005u, "Out of memory");
            ErrorCode_Hashtable.Add(0x08000000u, "General error");
            ErrorCode_Hashtable.Add(0x08000020u, "Data cannot be transferred or stored to the application");
            ErrorCode_Hashtable.Add(0x08000021u, "Data cannot be transferred or stored to the application because of local control");
            ErrorCode_Hashtable.Add(0x25100000u, "CANopen Advantech VendorID is 251");
            ErrorCode_Hashtable.Add(0x25100001u, "Wrong EDS file content");
            ErrorCode_Hashtable.Add(0x25100002u, "SDO read operation failed");
            ErrorCode_Hashtable.Add(0x25100003u, "SDO write operation failed");
            ErrorCode_Hashtable.Add(0x25100004u, "Fail to change node state");
            ErrorCode_Hashtable.Add(0x25100005u, "Master node is not exist");
            ErrorCode_Hashtable.Add(0x25100006u, "Invalid node id, for example: node id is over 127");
            ErrorCode_Hashtable.Add(0x25100007u, "Invalid node object handle");
            ErrorCode_Hashtable.Add(0x25100008u, "The ID of remote node is exist");
            ErrorCode_Hashtable.Add(0x25100009u, "Remote node is in operational state that can not do this operation");
            ErrorCode_Hashtable.Add(0x2510000Au, "CAN port can not open");
            ErrorCode_Hashtable.Add(0x2510000Bu, "Do not support the function");
            ErrorCode_Hashtable.Add(0x2510000Cu, "Remote nodes count is over the limit in list, maximum nodes are 127");
            ErrorCode_Hashtable.Add(0x2510000Du, "The node id is exist in list");
            ErrorCode_Hashtable.Add(0x2510000Eu, "Generate a emergency code failed");
            ErrorCode_Hashtable.Add(0x2510000Fu, "License failed. The acoapi library only supports Advantech allowed products");
            ErrorCode_Hashtable.Add(0x25100012u, "The 29-bit COB-ID should be 1");
            ErrorCode_Hashtable.Add(0x25100013u, "Transmit PDO failed, may be not in Operational state, PDO offset invalid or PDO data invalid");
            ErrorCode_Hashtable.Add(0x25100014u, "Exception occurs");
            ErrorCode_Hashtable.Add(0x25100015u, "The transmission type of PDO is invalid to send. It should be 255 for COS");
            ErrorCode_Hashtable.Add(0x1000u, "Generic error");
            ErrorCode_Hashtable.Add(0x2000u, "Current error");
            ErrorCode_Hashtable.Add(0x2100u, "Current, device input side error");
            ErrorCode_Hashtable.Add(0x2200u, "Current inside the device error");
            ErrorCode_Hashtable.Add(0x2300u, "Current inside the device error");
            ErrorCode_Hashtable.Add(0x3000u, "Voltage error");
            ErrorCode_Hashtable.Add(0x3100u, "Main Voltage error");
            ErrorCode_Hashtable.Add(0x3200u, "Voltage inside the device error");
            ErrorCode_Hashtable.Add(0x3300u, "Output voltage error");
            ErrorCode_Hashtable.Add(0x4000u, "Temperature error");
            ErrorCode_Hashtable.Add(0x4100u, "Ambient temperature error");
            ErrorCode_Hashtable.Add(0x4200u, "Device temperature error");
            ErrorCode_Hashtable.Add(0x5000u, "Device hardware error");
            ErrorCode_Hashtable.Add(0x6000u, "Device software error");
            ErrorCode_Hashtable.Add(0x6100u, "Internal software error");
            ErrorCode_Hashtable.Add(0x6200u, "User software error");
            ErrorCode_Hashtable.Add(0x6300u, "Data set error");
            ErrorCode_Hashtable.Add(0x7000u, "Additional modules error");
            ErrorCode_Hashtable.Add(0x8000u, "Monitoring error");
            ErrorCode_Hashtable.Add(0x8100u, "Start code of Monitoring Communication error");
            ErrorCode_Hashtable.Add(0x8110u, "CAN Overrun (Objects lost)");
            ErrorCode_Hashtable.Add(0x8120u, "CAN in Error Passive Mode");
            ErrorCode_Hashtable.Add(0x8130u, "Life guard error or heartbeat error");
            ErrorCode_Hashtable.Add(0x8140u, "Recovered from bus off");
            ErrorCode_Hashtable.Add(0x8150u, "Transmit COB-ID collision");
            ErrorCode_Hashtable.Add(0x8200u, "Start code of Protocol error");
            ErrorCode_Hashtable.Add(0x8210u, "PDO not processed due to length error");
            ErrorCode_Hashtable.Add(0x8220u, "PDO length exceeded");
            ErrorCode_Hashtable.Add(0x9000u, "External error");
            ErrorCode_Hashtable.Add(0xF000u, "Additional functions error");
            ErrorCode_Hashtable.Add(0xFF00u, "Device specific error");
        }

    }
}
