namespace RelayCom.VS4Codecs
{
    /// <summary>
    /// Value indices of a block matrix row.
    /// </summary>
    public enum BlockMatrixIndex
    {
        SOURCE_VALUE_INDEX = 0,
        TARGET_VALUE_INDEX = 1
    }
}
