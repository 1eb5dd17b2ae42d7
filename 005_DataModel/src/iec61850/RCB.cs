/*
 * Abstract base for report settings: name, report ID, the dataset both as an object and as a name,
 * integrity period, buffer time and revision. It also holds trigger flags and flags choosing which
 * fields a report includes. Indexed starts true, every other flag starts false, and BRCB extends
 * this class without adding members.
 */
namespace DataModel.iec61850
{
    public abstract class RCB
    {
        #region Constructors

        protected RCB() { }

        #endregion

        #region Properties

        public string Name { get; set; }
        public string ReportID { get; set; }
        public Dataset Dataset { get; set; }
        public string DatasetName { get; set; }
        public int IntegPeriod { get; set; }
        public int BufferTime { get; set; }
        public int ConfRev { get; set; }
        public bool TriggerDataChange { get; set; }
        public bool TriggerQualityChange { get; set; }
        public bool TriggerDataUpdate { get; set; }
        public bool TriggerIntegrity { get; set; }
        public bool TriggerGI { get; set; }
        public bool FieldSeqNro { get; set; }
        public bool FieldTimestamp { get; set; }
        public bool FieldReason { get; set; }
        public bool FieldDataset { get; set; }
        public bool FieldDataRef { get; set; }
        public bool FieldOverflow { get; set; }
        public bool FieldEntryID { get; set; }
        public bool FieldConfRev { get; set; }
        public bool FieldSegment { get; set; }
        public bool Indexed { get; set; } = true;

        #endregion
    }
}
