/*
 * Bundles one port's settings as a single value: name, byte ID, role, baud rate, SDO and PDO
 * counts, a SYNC flag, a profile and a network manager.
 */
namespace CANopenNetWork_Utility
{
    public struct NewPortInfo
    {
        public string port_Name;
        public byte port_ID;
        public Objdict.WhoAmI port_WhoAMI; 
        public int baudrate;
        public int SDOServerCount;
        public int SDOClientCount;
        public int RPDOCount;
        public int TPDOCount;
        public bool isGenSYNC;
        public string profile;
        public Objdict.NetWorkManger netWorkManager;
    }
}
