/*
 * Extends the base IED with settings for SBO and BCR types, names, report control blocks, datasets
 * and GOOSE options, and gives several of them defaults. The constructor sets the manufacturer and
 * config version, adds one LD named by VampLDInst, and names the AP S1.
 */
using System.Collections.Generic;

namespace DataModel.G5.iec61850
{
    public class IED : DataModel.iec61850.IED
    {
        protected static readonly string VampLDInst = "Relay";

        /// <summary>
        /// TypeOfBcr has no initializer, so it starts at INT32, the first member, while TypeOfSbo
        /// starts at Vs65.
        /// </summary>
        public enum BCRType { INT32, INT64, INT128 };
        public enum SBOType { Vs64, Vs65, Vs129 };

        public IED()
        {
            Manufacturer = "Zallanex Electric";
            ConfigVersion = "1.0";

            DataModel.iec61850.LD vampLD = new DataModel.iec61850.LD();
            vampLD.Name = VampLDInst;
            LDs.Add(vampLD);
            AP.Name = "S1";
        }

        public SBOType TypeOfSbo { get; set; } = SBOType.Vs65;

        public BCRType TypeOfBcr { get; set; }

        public bool LongNames { get; set; }

        public bool SdoAllowedInDs { get; set; } = true;

        public bool RsrvInBrcb { get; set; }

        public bool OwnerInRcb { get; set; }

        public bool InstantiatedRcBs { get; set; }

        public int ArraySize { get; set; } = 16;

        public List<DataModel.iec61850.Dataset> DynamicDatasets { get; set; }

        public DataModel.iec61850.IED.ControlMode ObjectControlMode { get; set; } = DataModel.iec61850.IED.ControlMode.Direct;

        public bool GooseFixedLength { get; set; }

        public string[] GooseSubMaCs { get; set; }

        public int GooseMaxTime { get; set; } = 20000;
    }
}
