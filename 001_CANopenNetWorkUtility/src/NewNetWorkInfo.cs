namespace CANopenNetWork_Utility
{
    /// <summary>
    /// What the New Network dialog collects for CANopenNetWorkManger.CreateNetwork.
    /// m_baudRate is in kbit/s, like CanPort.m_baudRate.
    /// </summary>
    public struct NewNetWorkInfo
    {
        public string m_netWorkName;
        public string m_masterDevice;
        public string m_EDSFileName;
        public byte m_masterNodeId;
        public int m_baudRate;
        public int m_receivePDOCount;
        public int m_TransPDOCount;
        public int m_sdoClientCount;
        public int m_sdoServerCount;
        public bool m_isGenSYNC;
        public bool m_isNodeGuard;
    }
}
