/*
 * Keeps one CANopen dictionary entry as a value type: a 16-bit index, an 8-bit sub-entry, a name,
 * type codes, a value and an access right.
 */
namespace CANopenNetWork_Utility
{
    /// <summary>
    /// Constructor DataInfo struct.
    /// </summary>
    public struct DataInfor
    {
        public ushort var_Index;
        public byte var_SunIndex;
        public string var_Name;
        public int var_Type;
        public int var_DataType;
        public int var_Number;
        public int var_IsPDOMapping;
        /// <summary>
        /// Typed as object, so a numeric value stored here is boxed and must be cast back to its
        /// exact type when read.
        /// </summary>
        public object var_Value;
        public Objdict.Access var_Access;

    }
}
