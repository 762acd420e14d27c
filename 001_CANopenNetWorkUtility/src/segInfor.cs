/*
 * Declares three value types: a tree node paired with an integer index range, a message holding a
 * byte ID with length and data text, and a message record holding a 32-bit ID, a size, a raw data
 * pointer and an enable flag.
 */
using System;

namespace CANopenNetWork_Utility
{
    public struct segInfor
    {
        public CanTreeNode segmentNode;
        public int minIndex;
        public int maxIndex;
    }

    public struct tPDOMsg
    {
        public byte cobid;
        public string datalen;
        public string data;
    }
    /// <summary>
    /// CANopen网络管理主站心跳报文结构体
    /// </summary>
    public struct tPDOMsgFifo
    {
        public UInt32 cobID;//报文ID
        public Byte size;//数据长度
        public IntPtr pData;//首个数据地址
        public bool isValid;//心跳报文使能
    }
}
