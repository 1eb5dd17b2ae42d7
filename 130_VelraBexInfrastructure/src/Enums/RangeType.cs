namespace VelraBex.Infrastructure.Enums
{
    /// <summary>
    /// How a parameter's value range is given and shown.
    /// </summary>
    public enum RangeType
    {
        None,
        Range,
        RangeB,
        RangeH,
        RangeHex,
        RangeN,
        Set,
        Comboxbox,
        TextBox,
        TEXT,
        TextOrEmpty,
        TextAndNumber,
        Timer,
        Calendar,
        IPAddr,
        Hyst,
        Inv,
        Kode,
        Kr,
        Ku2,
        KuPlus200,
        Ky2,
        MenuMask,
        NormalSigned,
        HalfSigned,
        DESCRIPTIVE_BITS_LIST,
        TaggedTabel,
        AmountOfTaggedTable
    }
}
