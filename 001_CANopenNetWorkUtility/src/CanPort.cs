using System;
using System.Data;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// One CAN node (master or slave) of a network: its settings, the root of its object
    /// dictionary in the configuration tree, and its run-time data.
    /// </summary>
    public class CanPort
    {
        public string m_Name;
        public byte m_nodeID;
        /// <summary>
        /// In kbit/s, e.g. 125.
        /// </summary>
        public int m_baudRate;
        public string m_Device;
        public Objdict.WhoAmI whoAmI;
        public CANopenNetwork m_CANopenNetWork;
        public EDSFileInfor m_EDSFileInfor;
        public CanTreeNode m_CanPortTreeRoot;
        public int m_rpdoCount;
        public int m_tpdoCount;
        public int sdoServerCount;
        public int sdoClientCount;
        public DataTable mappingTable;
        public Guid m_GUID = Guid.NewGuid();
        public CanPortManger portManger;
        /// <summary>
        /// PDOs received from or by this node while running.
        /// </summary>
        public uint PDOMsgCount;

        public CanTreeNode CanPortTreeRoot
        {
            get { return m_CanPortTreeRoot; }
            set { m_CanPortTreeRoot = value; }
        }

        public int rPDOCount
        {
            get { return m_rpdoCount; }
            set { m_rpdoCount = value; }
        }

        public int tPDOCount
        {
            get { return m_tpdoCount; }
            set { m_tpdoCount = value; }
        }
    }
}
