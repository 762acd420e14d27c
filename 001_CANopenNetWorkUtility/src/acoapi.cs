/*
 * Declares the managed bindings to the native acoapi.dll CANopen library: numeric codes for data
 * types, SDO aborts, library status values and emergency errors, plus Cdecl callback delegate
 * types, state and role enums, and extern entry points. Native objects are passed around as UInt32
 * handles. acoCreateNode yields a node handle that the port, object dictionary, SDO, emergency,
 * heartbeat and PDO calls take. acoCreateNetwork takes a master node handle and yields the network
 * handle used by the remote-node calls. Requests that finish asynchronously report back through
 * the registered delegates rather than through their return value.
 */
using System;
using System.Runtime.InteropServices;

public class acoapi
{
  /// <summary>
  /// Node ID 0 is the CANopen broadcast address and real node IDs lie in 1..127, so 255 can never
  /// match a node and serves as the invalid marker.
  /// </summary>
  public const UInt32 CBROADCAST_NODEID = 0x00;
  public const int CINVALID_NODEID = 255;
  /// <summary>
  /// Default bitrate in kbit/s, the unit of the kbits parameters of acoOpenCANPort and
  /// acoSetBaudrate; those take int, so this UInt32 must be cast when passed.
  /// </summary>
  public const UInt32 CACO_DEFAULT_KBITS = 125;

  /// <summary>
  /// Codes follow the CANopen object dictionary data type indexes and travel as the DataType byte
  /// of acoReadSDO, acoWriteSDO, acoSetODentry and acoGetODentry, and as dataType in
  /// TCOnReadSDOResult.
  /// </summary>
  public const Byte ACODT_BOOLEAN = 0x01;
  public const Byte ACODT_INT8 = 0x02;
  public const Byte ACODT_INT16 = 0x03;
  public const Byte ACODT_INT32 = 0x04;
  public const Byte ACODT_UINT8 = 0x05;
  public const Byte ACODT_UINT16 = 0x06;
  public const Byte ACODT_UINT32 = 0x07;
  public const Byte ACODT_REAL32 = 0x08;
  public const Byte ACODT_VISIBLE_STRING = 0x09;
  public const Byte ACODT_OCTET_STRING = 0x0A;
  public const Byte ACODT_UNICODE_STRING = 0x0B;
  public const Byte ACODT_TIME_OF_DAY = 0x0C;
  public const Byte ACODT_TIME_DIFFERENCE = 0x0D;
  public const Byte ACODT_DOMAIN = 0x0F;

  public const Byte ACODT_INT24 = 0x10;
  public const Byte ACODT_REAL64 = 0x11;
  public const Byte ACODT_INT40 = 0x12;
  public const Byte ACODT_INT48 = 0x13;
  public const Byte ACODT_INT56 = 0x14;
  public const Byte ACODT_INT64 = 0x15;
  public const Byte ACODT_UINT24 = 0x16;
  public const Byte ACODT_UINT40 = 0x18;
  public const Byte ACODT_UINT48 = 0x19;
  public const Byte ACODT_UINT56 = 0x1A;
  public const Byte ACODT_UINT64 = 0x1B;

  /*  accessing SDO object error codes */
  public const UInt32 ACOOD_SUCCESSFUL = 0x0000;
  /// <summary>
  /// Object-access abort codes; their 32-bit layout matches the abortCode parameter of the SDO
  /// result callbacks, where ACOOD_SUCCESSFUL (zero) stands for no abort.
  /// </summary>
  public const UInt32 ACOOD_UNSUPPORT_OBJECT = 0x06010000;
  public const UInt32 ACOOD_READ_NOT_ALLOWED = 0x06010001;
  public const UInt32 ACOOD_WRITE_NOT_ALLOWED = 0x06010002;
  public const UInt32 ACOOD_NO_SUCH_OBJECT = 0x06020000;
  public const UInt32 ACOOD_NOT_MAPPABLE = 0x06040041;
  public const UInt32 ACOOD_LENGTH_EXCEED = 0x06040042;
  public const UInt32 ACOOD_PARAM_INCOMPATIBILITY = 0x06040043;
  public const UInt32 ACOOD_INTERNAL_INCOMPATIBILITY = 0x06040047;
  public const UInt32 ACOOD_HW_ERROR = 0x06060000;
  public const UInt32 ACOOD_LENGTH_DATA_INVALID = 0x06070010;
  public const UInt32 ACOOD_LENGTH_DATA_TOO_HIGH = 0x06070012;
  public const UInt32 ACOOD_LENGTH_DATA_TOO_LOW = 0x06070013;
  public const UInt32 ACOOD_VALUE_RANGE_EXCEED = 0x06090030;
  public const UInt32 ACOOD_NO_SUCH_SUBINDEX = 0x06090011;
  public const UInt32 ACOOD_VALUE_TOO_HIGH = 0x06090031;
  public const UInt32 ACOOD_VALUE_TOO_LOW = 0x06090032;
  public const UInt32 ACOOD_INVALID_MAX_VALUE = 0x06090036;

  /// <summary>
  /// Transfer-protocol aborts in the 0x0503/0x0504 groups, kept apart from the object-access codes
  /// above but sharing the same 32-bit abort code space.
  /// </summary>
  public const UInt32 ACOSDOABT_TOGGLE_NOT_ALTERNED = 0x05030000;
  public const UInt32 ACOSDOABT_TIMED_OUT = 0x05040000;
  public const UInt32 ACOSDOABT_UNKNOW_COMMAND = 0x05040001;
  public const UInt32 ACOSDOABT_INVALID_BLOCK_SIZE = 0x05040002;
  public const UInt32 ACOSDOABT_INVALIC_SEQ_NUM = 0x05040003;
  public const UInt32 ACOSDOABT_CRC_ERROR = 0x05040004;
  public const UInt32 ACOSDOABT_OUT_OF_MEMORY = 0x05040005;
  
  public const UInt32 ACOSDOABT_GENERAL_ERROR = 0x08000000;
  public const UInt32 ACOSDOABT_DATA_TRANS_STORE_ERROR = 0x08000020;
  public const UInt32 ACOSDOABT_LOCAL_CTRL_ERROR = 0x08000021;
  /* End of error code */

  /* 
  with the following code for CANOpen control. 
  */
  public const UInt32 ACOERRBASE = 0x25100000;

  /// <summary>
  /// Library status values: success is zero and each failure is ACOERRBASE plus a small ordinal,
  /// e.g. ACOERR_SDO_READ_FAILED = 0x25100000 + 2 = 0x25100002, so its high bits tell it apart from
  /// the 0x05/0x06/0x08 SDO abort codes.
  /// </summary>
  public const UInt32 ACOERR_SUCCESS = 0x00000000;
  public const UInt32 ACOERR_INVALID_EDS_CONTENT = ACOERRBASE+1;
  public const UInt32 ACOERR_SDO_READ_FAILED = ACOERRBASE+2;
  public const UInt32 ACOERR_SDO_WRITE_FAILED = ACOERRBASE+3;
  public const UInt32 ACOERR_STATE_CHANGED_FAILED = ACOERRBASE+4;
  public const UInt32 ACOERR_INVALID_MASTER = ACOERRBASE+5;
  public const UInt32 ACOERR_INVALID_NODEID = ACOERRBASE+6;
  public const UInt32 ACOERR_INVALID_NODE = ACOERRBASE+7;
  public const UInt32 ACOERR_REMOTE_NODEID_EXIST = ACOERRBASE+8;

  public const UInt32 ACOERR_REMOTE_STATE_OPER = ACOERRBASE+9;
  public const UInt32 ACOERR_CANPORT_NOT_OPEN = ACOERRBASE+10;
  public const UInt32 ACOERR_NOT_SUPPORT = ACOERRBASE+11;
  public const UInt32 ACOERR_REMOTE_NODES_OVER = ACOERRBASE+12;
  public const UInt32 ACOERR_NODEID_EXIST = ACOERRBASE+13;
  public const UInt32 ACOERR_EMCY_FAILED = ACOERRBASE+14;
  public const UInt32 ACOERR_LICENSE_INVALID = ACOERRBASE+15;
  public const UInt32 ACOERR_TIMER_IS_FULL = ACOERRBASE+16;
  public const UInt32 ACOERR_PDO_HAS_INHIBIT_TIME = ACOERRBASE+17;
  public const UInt32 ACOERR_PDO_COBID_29BIT = ACOERRBASE+18;
  public const UInt32 ACOERR_PDO_TRANS_EVENT_INVALID = ACOERRBASE+19;
  /// <summary>
  /// Despite the different prefix these continue the same ordinal sequence: 20 and 21 give
  /// 0x25100014 and 0x25100015.
  /// </summary>
  public const UInt32 ACCERR_EXCEPTION = ACOERRBASE+20;
  public const UInt32 ACCERR_PDO_TRANS_FAILED = ACOERRBASE+21;
  /* end of error code */

  /* Emergency Reset code  - Error Register (0x1001) */
  public const UInt32 ACOEMCYERR_RESEST = 0x0000;
  /// <summary>
  /// Emergency codes are hierarchical: the top digit is the class and lower digits refine it, e.g.
  /// 0x8110 lies under 0x8100, which lies under 0x8000. They are declared UInt32, but acoSendEmcy,
  /// acoResetEmcy and TCOnPostEmcyEvent use UInt16, so casts are needed.
  /// </summary>
  public const UInt32 ACOEMCYERR_GENERIC = 0x1000;
  public const UInt32 ACOEMCYERR_CURRENT = 0x2000;
  public const UInt32 ACOEMCYERR_CURRENT_DEVICE_INPUT = 0x2100;
  public const UInt32 ACOEMCYERR_CURRENT_DEVICE_INSIDE = 0x2200;
  public const UInt32 ACOEMCYERR_CURRENT_DEVICE_OUTPUT = 0x2300;
  public const UInt32 ACOEMCYERR_VOLTAGE = 0x3000;
  public const UInt32 ACOEMCYERR_VOLTAGE_MAINS = 0x3100;
  public const UInt32 ACOEMCYERR_VOLTAGE_INSIDE_DEVICE = 0x3200;
  public const UInt32 ACOEMCYERR_VOLTAGE_OUTPUT = 0x3300;
  public const UInt32 ACOEMCYERR_TEMPERATURE = 0x4000;
  public const UInt32 ACOEMCYERR_TEMPERATURE_AMBIENT = 0x4100;
  public const UInt32 ACOEMCYERR_TEMPERATURE_DEVICE = 0x4200;
  public const UInt32 ACOEMCYERR_DEVICE_HW = 0x5000;
  public const UInt32 ACOEMCYERR_DEVICE_SW = 0x6000;
  public const UInt32 ACOEMCYERR_DEVICE_SW_INTERNAL = 0x6100;
  public const UInt32 ACOEMCYERR_DEVICE_SW_USER = 0x6200;
  public const UInt32 ACOEMCYERR_DEVICE_SW_DATA = 0x6300;
  public const UInt32 ACOEMCYERR_ADDITIONAL_MODULES = 0x7000;
  public const UInt32 ACOEMCYERR_MONITOR = 0x8000;
  public const UInt32 ACOEMCYERR_MONITOR_COMMUN = 0x8100;
  public const UInt32 ACOEMCYERR_MONITOR_CAN_OVERRUN = 0x8110;
  public const UInt32 ACOEMCYERR_MONITOR_PASSIVE_MODE = 0x8120;
  public const UInt32 ACOEMCYERR_MONITOR_GUARD = 0x8130;
  public const UInt32 ACOEMCYERR_MONITOR_RECOVER_BUSOFF = 0x8140;
  public const UInt32 ACOEMCYERR_MONITOR_COBID_COLLISION = 0x8150;
  public const UInt32 ACOEMCYERR_PROTOCOL = 0x8200;
  public const UInt32 ACOEMCYERR_PDO_LENGTH_INVALID = 0x8210;
  public const UInt32 ACOEMCYERR_PDO_LENGTH_EXCEEDED = 0x8220;
  public const UInt32 ACOEMCYERR_EXTERNAL = 0x9000;
  public const UInt32 ACOEMCYERR_ADDITIONAL_FUNC = 0xF000;
  public const UInt32 ACOEMCYERR_DEVICE_SPECIFIC = 0xFF00;

  /* Network Node 管理控制 */
  [UnmanagedFunctionPointer(CallingConvention.Cdecl)]public delegate void TCOnPostEmcyEvent(UInt32 hNode, Byte NodeID, UInt16 errCode, Byte errReg, IntPtr errManufacField, IntPtr pvArg);
  /// <summary>
  /// dataType and dataLen describe the native buffer at pData, which has to be copied out with
  /// Marshal methods rather than used as a managed array.
  /// </summary>
  [UnmanagedFunctionPointer(CallingConvention.Cdecl)]public delegate void TCOnReadSDOResult(UInt32 hNode,Byte NodeId,UInt16 wIndex,Byte SubIndex,Byte dataType,UInt32 dataLen,IntPtr pData,UInt32 abortCode,IntPtr pvArg);
  [UnmanagedFunctionPointer(CallingConvention.Cdecl)]public delegate void TCOnWriteSDOResult(UInt32 hNode,Byte NodeId,UInt16 wIndex,Byte SubIndex,UInt32 abortCode,IntPtr pvArg);
  /// <summary>
  /// Unlike the other callbacks this one returns a UInt32 to its native caller, so the managed
  /// handler must always produce a value.
  /// </summary>
  [UnmanagedFunctionPointer(CallingConvention.Cdecl)]public delegate UInt32 TCOnODDataChangedEvent(UInt32 hNode,UInt16 Index,Byte SubIndex,Byte DataType,UInt32 DataLen,IntPtr pData,IntPtr pvArg);
  [UnmanagedFunctionPointer(CallingConvention.Cdecl)]public delegate void TCOnBootupEvent(UInt32 hNode,Byte NodeId,IntPtr pvArg);
  /// <summary>
  /// currState is marshalled as the int underlying e_acoNodeState.
  /// </summary>
  [UnmanagedFunctionPointer(CallingConvention.Cdecl)]public delegate void TCOnHeartbeatEvent(UInt32 hNode,Byte NodeId,e_acoNodeState currState,IntPtr pvArg);
  [UnmanagedFunctionPointer(CallingConvention.Cdecl)]public delegate void TCOnHeartbeatErrorEvent(UInt32 hNode,Byte NodeId,IntPtr pvArg);
  /// <summary>
  /// size gives the byte count at pData; bRTR arrives as a raw byte, not a bool.
  /// </summary>
  [UnmanagedFunctionPointer(CallingConvention.Cdecl)]public delegate void TCOnRecvPDOEvent(UInt32 hNode,int rpdoIndex,UInt32 cobId,Byte bRTR,Byte size,IntPtr pData,IntPtr pvArg);

  /// <summary>
  /// One signature serves every e_GeneralEventType; the event kind is chosen at registration in
  /// acoRegGeneralEvent, not passed to the callback.
  /// </summary>
  [UnmanagedFunctionPointer(CallingConvention.Cdecl)]public delegate void TCOnGeneralEvent(UInt32 hNode,IntPtr pvArg);

  /* define CANopen Node State */
  public enum e_acoNodeState: int {
  ns_Initialisation = 0x00,
  ns_Stopped = 0x04,
  ns_Operational = 0x05,
  ns_Pre_operational = 0x7F,
  ns_Unknown_state = 0x0F
  }

  /// <summary>
  /// Returned by acoGetNodeRole and marshalled as int.
  /// </summary>
  public enum e_nodeRole : int {
   Slave = 0,
   Master = 1,
   RemoteNode = 2,
   UnknownRole = 15
  }

  public enum e_ODvalueType : byte {
   vt_UNSIGNED8 = ACODT_UINT8
  }

  /// <summary>
  /// Reuses the ACODT_ values, so a member cast to byte can be passed directly as a DataType
  /// argument; it covers only a subset of the codes.
  /// </summary>
  public enum e_acoDataType : byte {
   dt_OS8 = ACODT_INT8,
   dt_SInt16 = ACODT_INT16,
   dt_SInt32 = ACODT_INT32,
   dt_Unit8 = ACODT_UINT8,
   dt_Unit16 = ACODT_UINT16,
   dt_Unit32 = ACODT_UINT32,
   dt_Real32 = ACODT_REAL32,
   dt_Real64 = ACODT_REAL64,
   dt_SInt64 = ACODT_INT64,
   dt_Unit64 = ACODT_UINT64
  }

  /// <summary>
  /// Members are numbered implicitly 0 through 5 in declaration order, and that number is what
  /// acoRegGeneralEvent receives, so reordering or inserting members changes which event is
  /// registered.
  /// </summary>
  public enum e_GeneralEventType: int {
   et_STATE_INITIALIZE,
   et_STATE_PREOPERATIONAL,
   et_STATE_OPERATIONAL,
   et_STATE_STOPPED,
   et_POST_SYNC,
   et_POST_PDO
  }

  /// <summary>
  /// The driver name is marshalled as an ANSI string, the DllImport default when no CharSet is
  /// given. The returned handle is released with acoFreeNode.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoCreateNode(string pCANDriverName);
  [DllImport("acoapi.dll")] public static extern void acoFreeNode(UInt32 hNode);
  [DllImport("acoapi.dll")] public static extern UInt32 acoOpenCANPort(UInt32 hNode,string pPortName,int kbits);
  [DllImport("acoapi.dll")] public static extern UInt32 acoSetBaudrate(UInt32 hNode,int kbits);
  [DllImport("acoapi.dll")] public static extern UInt32 acoCloseCANPort(UInt32 hNode);

  /// <summary>
  /// pNodeId is passed by reference, so the caller's byte can be changed by the import.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoNodeImportEDS(UInt32 hNode,String pProfile,ref Byte pNodeId);
  [DllImport("acoapi.dll")] public static extern Byte acoGetNodeId(UInt32 hNode);
  [DllImport("acoapi.dll")] public static extern UInt32 acoSetNodeId(UInt32 hNode,Byte NodeId);
  
  [DllImport("acoapi.dll")] public static extern e_acoNodeState acoGetNodeState(UInt32 hNode);
  [DllImport("acoapi.dll")] public static extern UInt32 acoSetNodeState(UInt32 hNode,e_acoNodeState newState);
  
  [DllImport("acoapi.dll")] public static extern UInt32 acoStartNode(UInt32 hNode);
  [DllImport("acoapi.dll")] public static extern UInt32 acoStopNode(UInt32 hNode);

  [DllImport("acoapi.dll")] public static extern e_nodeRole acoGetNodeRole(UInt32 hNode);

  /// <summary>
  /// The result arrives later through pf, so the delegate instance must outlive this call until its
  /// callback has fired.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoReadSDO(UInt32 hNode,Byte NodeId,UInt16 wIndex,Byte SubIndex,Byte DataType,TCOnReadSDOResult pf,IntPtr pvArg);
  /// <summary>
  /// pData must point to DataLen bytes of unmanaged memory, for example from Marshal.AllocHGlobal,
  /// which the caller allocates and frees.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoWriteSDO(UInt32 hNode,Byte NodeId,UInt16 wIndex,Byte SubIndex,Byte DataType,UInt32 DataLen,IntPtr pData,TCOnWriteSDOResult pf,IntPtr pvArg);

  /// <summary>
  /// pData is a caller-supplied native buffer; the type and length travel through the two ref
  /// parameters.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoGetODentry(UInt32 hNode,UInt16 wIndex,Byte SubIndex,ref Byte pDataType,ref UInt32 pDataLen,IntPtr pData);
  [DllImport("acoapi.dll")] public static extern UInt32 acoSetODentry(UInt32 hNode,UInt16 wIndex,Byte SubIndex,Byte DataType,UInt32 DataLen,IntPtr pData);

  /// <summary>
  /// Registration and removal are keyed by the same index/subindex pair, and the cb instance must
  /// stay referenced until acoUnRegODDataChangedEvent is called.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoRegODDataChangedEvent(UInt32 hNode,UInt16 wIndex,Byte SubIndex,TCOnODDataChangedEvent cb,IntPtr pvArg);
  [DllImport("acoapi.dll")] public static extern UInt32 acoUnRegODDataChangedEvent(UInt32 hNode,UInt16 wIndex,Byte SubIndex);

  [DllImport("acoapi.dll")] public static extern UInt32 acoRegGeneralEvent(UInt32 hNode,e_GeneralEventType et,TCOnGeneralEvent cb,IntPtr pvArg);

  /* 
  for emergency control 
  */
  [DllImport("acoapi.dll")] public static extern UInt32 acoRegEmcyEvent(UInt32 hNode, TCOnPostEmcyEvent pf, IntPtr pvArg); 
  /// <summary>
  /// The byte[] is marshalled as a pointer to its first element; errCode takes the ACOEMCYERR_
  /// values after a cast to UInt16.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoSendEmcy(UInt32 hNode, UInt16 errCode, Byte errRegMask, UInt16 addInfo, byte[] errManufacField);
  [DllImport("acoapi.dll")] public static extern UInt32 acoResetEmcy(UInt32 hNode, UInt16 errCode);
  /// <summary>
  /// A bool parameter marshals by default as a 4-byte Win32 BOOL.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoSendData(UInt32 hNode, UInt32 CobId, bool bRTR, UInt32 dataLen, IntPtr pData);

  /* 
  for Heartbeat monitor. 
  */
  [DllImport("acoapi.dll")] public static extern UInt32 acoRegHeartbeatErrorEvent(UInt32 hNode, TCOnHeartbeatErrorEvent cb, IntPtr pvArg);
  [DllImport("acoapi.dll")] public static extern UInt32 acoRegHeartbeatEvent(UInt32 hNode, TCOnHeartbeatEvent cb, IntPtr pvArg);
  
  /*
  for PDO
  */
  [DllImport("acoapi.dll")] public static extern UInt32 acoRegRecvPDOEvent(UInt32 hNode, TCOnRecvPDOEvent cb, IntPtr pvArg);
  /// <summary>
  /// tpdoIndex selects a transmit PDO, the counterpart of rpdoIndex in TCOnRecvPDOEvent.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoSendPDOwithCOS(UInt32 hNode, int tpdoIndex);
 

  /* 
  * 	Network control 
   */	

  [DllImport("acoapi.dll")] public static extern UInt32 acoCreateNetwork(UInt32 hMasterNode);
  /// <summary>
  /// Releases a handle obtained from acoCreateNetwork.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern void   acoFreeNetwork(UInt32 hNetworkObject);
  [DllImport("acoapi.dll")] public static extern UInt32 acoStartNetwork(UInt32 hNetworkObject);
  [DllImport("acoapi.dll")] public static extern UInt32 acoStopNetwork(UInt32 hNetworkObject);

  /// <summary>
  /// The count pairs with acoGetRemoteNodebyPos for walking the list by position, while
  /// acoGetRemoteNode looks a node up by ID.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoGetRemoteNodeCount(UInt32 hNetworkObject);
  [DllImport("acoapi.dll")] public static extern UInt32 acoGetRemoteNode(UInt32 hNetworkObject, UInt32 NodeId);
  [DllImport("acoapi.dll")] public static extern UInt32 acoGetRemoteNodebyPos(UInt32 hNetworkObject, UInt32 _Pos);
  /// <summary>
  /// The bool result is unmarshalled from a 4-byte Win32 BOOL.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern bool   acoRemoteNodeExist(UInt32 hNetworkObject, UInt32 NodeId);

  /// <summary>
  /// NodeId is UInt32 here but Byte in acoNetworkRemoveSlave and acoNetworkSetState, so the same ID
  /// needs different casts.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoNetworkAddSlave(UInt32 hNetworkObject, UInt32 NodeId, string pFileName);
  [DllImport("acoapi.dll")] public static extern UInt32 acoNetworkRemoveSlave(UInt32 hNetworkObject, Byte NodeId);
  [DllImport("acoapi.dll")] public static extern UInt32 acoNetworkSetState(UInt32 hNetworkObject, Byte NodeId, e_acoNodeState newState);

  [DllImport("acoapi.dll")] public static extern UInt32 acoReqNodeGuard(UInt32 hNetworkObject, Byte NodeId);
  [DllImport("acoapi.dll")] public static extern UInt32 acoStartRemoteNode(UInt32 hNetworkObject, Byte NodeId);
  [DllImport("acoapi.dll")] public static extern UInt32 acoStopRemoteNode(UInt32 hNetworkObject, Byte NodeId);

  /// <summary>
  /// As with every registration here, the delegate passed must stay referenced for as long as
  /// boot-up events can arrive.
  /// </summary>
  [DllImport("acoapi.dll")] public static extern UInt32 acoRegBootupEvent(UInt32 hNetworkNode, TCOnBootupEvent cb, IntPtr pvArg);
}
