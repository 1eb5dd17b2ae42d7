/*
 * Pairs an operation identifier with its start and end progress values.
 */
namespace TORVATRA.Driver.Drivers
{
    public  class OperationDescription
    {
        public string OperationId { get; set; }
        public int StartProgress { get; set; }
        public int EndProgress { get; set; }
    }
}
