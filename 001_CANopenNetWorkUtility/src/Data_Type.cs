namespace CANopenNetWork_Utility
{
    /// <summary>
    /// Type codes the communication dialog gives its entries: the data types carry
    /// Objdict.DataType's codes and ARRAY the object code Objdict.ARRAY.
    /// </summary>
    public enum Data_Type
    {
        UNSIGNED8 = Objdict.DataType.UNSIGNED8,
        UNSIGNED16 = Objdict.DataType.UNSIGNED16,
        UNSIGNED32 = Objdict.DataType.UNSIGNED32,
        VISIBLE_STRING = Objdict.DataType.VISIBLE_STRING,
        ARRAY = Objdict.ARRAY
    }
}
