/*
 * Plain holder for one GOOSE control block: its LD, name, VLAN, application and revision settings,
 * and the dataset it refers to. The destination MAC and the min and max times start with preset
 * defaults.
 */
namespace DataModel.iec61850
{
    public class GoCB
    {
        #region Constructors

        public GoCB() { }

        #endregion

        #region Properties

        public string LdInst { get; set; }
        public string Name { get; set; }
        public int VlanID { get; set; }
        public int VlanPriority { get; set; }
        public int AppID { get; set; }
        public string GooseID { get; set; }
        public int ConfRev { get; set; }
        public bool FixedLength { get; set; }
        public Dataset Dataset { get; set; }
        public string DestMAC { get; set; } = "00-00-00-00-00-00";
        public int MinTime { get; set; } = -1;
        public int MaxTime { get; set; } = -1;

        #endregion
    }
}
