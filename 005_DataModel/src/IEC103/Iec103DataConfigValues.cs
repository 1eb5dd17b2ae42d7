/*
 * Holds the function and information numbers shared by analog and digital configuration values.
 */
namespace DataModel.IEC103
{
    public class Iec103DataConfigValues
    {
        public int InformationNumber { get; set; }
        public int FunctionNumber { get; set; }
    }
}
