namespace Studio.Data.Model.Configuration.PSL
{
    /// <summary>
    /// The PSL setting groups of a Courier device; the number is the group number that goes into
    /// the extracted file name (011_Group1) and to the PSL extraction.
    /// </summary>
    public enum PSLGroupType
    {
        G1 = 1,
        G2 = 2,
        G3 = 3,
        G4 = 4
    }
}
