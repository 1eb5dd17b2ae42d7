using System.ComponentModel;

namespace VelraBex.Infrastructure.Enums
{
    public enum DeviceFamilyType
    {
        Unknown,
        [Description("P1")]
        P1,
        [Description("P3")]
        P3,
        [Description("P5")]
        P5,
        [Description("V")]
        V,
        [Description("A3")]
        A3
    }
}
