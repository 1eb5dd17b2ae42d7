/*
 * Parameter properties that a rule can affect; each value is a distinct bit, so values combine
 * into a mask, for example Unit | Range = 0x21.
 */
namespace DataModel.G5.DependencyRules
{
    public enum PropertyName
    {
        Unit = 0x01,
        Label = 0x02,
        Length = 0x04,
        Description = 0x08,
        Access = 0x10,
        Range = 0x20,
        Value = 0x40
    }
}
