using System.Collections;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// One CANopen network: its tree nodes, its master port, the ports by node ID, and the
    /// native handles and callbacks while it runs.
    /// </summary>
    public class CANopenNetwork
    {
        public string m_NetWorkName;
        public CanTreeNode m_NetWorkNode;
        public CanTreeNode m_MasterNode;
        public CanTreeNode m_SlavesNode;
        /// <summary>
        /// The master's node in the run-time tree, built by buildnetwork.
        /// </summary>
        public CanTreeNode m_rMasterNode;
        public CanPort MasterCanPort;
        /// <summary>
        /// Node ID (byte) to CanPort.
        /// </summary>
        public Hashtable UsedCanPortsHashtable = new Hashtable();
        public uint m_hMaster;
        public uint m_hNetwork;
        public bool isNetOpen;
        public bool bPDOActive;
        public acoapi.e_acoNodeState netState;

        // The registered callbacks are kept here so the delegates live while the stack holds them.
        public acoapi.TCOnHeartbeatErrorEvent HearbeatErrorCallback;
        public acoapi.TCOnBootupEvent BootupCallback;
        public acoapi.TCOnPostEmcyEvent EMCYCallback;
        public acoapi.TCOnRecvPDOEvent RecvPDOEvent;
        public acoapi.TCOnGeneralEvent PreoperationalCallback;
        public acoapi.TCOnGeneralEvent OperationalCallback;
        public acoapi.TCOnGeneralEvent StopCallback;
    }
}
