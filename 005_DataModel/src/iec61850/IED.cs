/*
 * Top of an IED model, holding its LDs, datasets, GOOSE and report control blocks, identity
 * strings, an access point and external references. It offers lookups of an LN or a dataset by
 * name.
 */
using System.Collections.Generic;
using System.Linq;

namespace DataModel.iec61850
{
    public class IED
    {
        #region Constructors

        public IED()
        {
            // Every IED starts with its own access point, and the back-reference lets the access
            // point reach its IED.
            AP = new AccessPoint();
            AP.IED = this;
        }

        #endregion

        #region Classes

        public enum ControlMode
        {
            Status = 0,
            Direct = 1,
            Select = 2,
            DirectSecurity = 3,
            SelectSecurity = 4
        }

        #endregion

        #region Properties

        /// <summary>
        /// This array is indexed by the ControlMode value, so its order must match the enum; for
        /// example, ControlMode.Select (2) maps to "sbo-with-normal-security".
        /// </summary>
        public static readonly string[] ControlModeString = new string[]
        { "status-only", "direct-with-normal-security", "sbo-with-normal-security", "direct-with-enhanced-security", "sbo-with-enhanced-security" };
        public List<LD> LDs { get; } = new List<LD>();
        public List<Dataset> Datasets { get; } = new List<Dataset>();
        public List<GoCB> GoCBs { get; set; } = new List<GoCB>();
        public List<URCB> UrcBs { get; set; } = new List<URCB>();
        public List<BRCB> BrcBs { get; set; } = new List<BRCB>();

        public string Name { get; set; }
        public string IedType { get; set; }
        public string Version { get; set; }
        public string Manufacturer { get; set; }
        public string ConfigVersion { get; set; }
        public AccessPoint AP { get; set; }
        public ExtRef[] ExtRefs { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Searches the LNs list of each LD in order and returns the first name match, or null if
        /// there is none. An LD's LN0 property is not searched on its own.
        /// </summary>
        public LN GetLNByName(string name)
        {
            foreach (LD ld in LDs)
            {
                LN ln = ld.LNs.FirstOrDefault(x => x.Name == name);
                if (ln != null)
                {
                    return ln;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the first dataset with that exact name, or null.
        /// </summary>
        public Dataset GetDSByName(string name)
        {
            return Datasets.FirstOrDefault(x => x.Name == name);
        }

        #endregion
    }
}
