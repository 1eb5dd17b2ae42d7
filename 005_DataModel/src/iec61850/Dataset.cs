/*
 * A named list of FCDA entries owned by a logical node, with a lookup of the entries that point at
 * a given LN. Its XML writer emits a DataSet element holding each entry. Empty datasets are
 * written only for ICD output, and a dataset with more than 150 entries makes the export throw.
 */
using System.Collections.Generic;
using System.Xml;
using VelraBex.Infrastructure.Exceptions;

namespace DataModel.iec61850
{
    public class Dataset : SCLNode
    {
        #region Fields

        private const int MaxFcdaEntries = 150;

        #endregion

        #region Constructors

        public Dataset() { }

        public Dataset(string name)
        {
            Name = name;
        }

        #endregion

        #region Properties

        public List<FCDA> Entries { get; } = new List<FCDA>();

        public LN Parent { get; set; }
        /// <summary>
        /// "name" attribute for DataSet in the [LN0] section.
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Optional "desc" attribute for DataSet
        /// </summary>
        public string Desc { get; set; }
        public bool Dynamic { get; set; }
        public bool Persistent { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Returns TRUE if the dataset has no entries
        /// </summary>
        public bool IsEmpty()
        {
            // Entries is created with the object and has no setter, so this is true exactly when
            // the list has no items.
            return Entries == null || !(Entries.Count > 0);
        }

        /// <summary>
        /// Matches the entry's LD instance against the LN's parent LD name, plus prefix, class and
        /// instance. DO and DA names are ignored, and the LN must have its Parent set.
        /// </summary>
        public List<FCDA> GetEntriesForLN(LN ln)
        {
            List<FCDA> result = new List<FCDA>();
            for (int i = Entries.Count, iI = 0; iI < i; iI++)
            {
                FCDA fcda = Entries[iI];
                if (fcda.LdInst == ln.Parent.Name &&
                    fcda.LnPrefix == ln.LnPrefix &&
                    fcda.LnClass == ln.LnClass &&
                    fcda.LnInst == ln.LnInst)
                {
                    result.Add(fcda);
                }
            }
            return result;
        }
        /// <summary>
        /// Method to write XML data
        /// </summary>
        /// <param name="writer">XmlWriter object</param>
        public override void WriteXML(XmlWriter writer, SCLSettings settings)
        {
            // Generate empty datasets for ICDs and skip them for non-ICDs
            if (settings.IsICD || !IsEmpty())
            {
                writer.WriteStartElement("DataSet");
                writer.WriteAttributeString("name", Name);
                if (Desc != null)
                {
                    writer.WriteAttributeString("desc", Desc);
                }
            }
            if (!IsEmpty())
            {
                if (Entries.Count > MaxFcdaEntries)
                {
                    // The message packs the code, the actual count, the dataset name and the
                    // limit, separated by pipes, for example "DATASET-FCDA|151|DS1|150". The
                    // DataSet start tag has already been written when this throws.
                    throw new SCLExportException($"DATASET-FCDA|{Entries.Count}|{Name}|{MaxFcdaEntries}");
                }
                foreach (FCDA entry in Entries)
                {
                    entry.WriteXML(writer, settings);
                }
            }
            // This repeats the opening condition so that the DataSet end tag is written exactly
            // when the start tag was.
            if (settings.IsICD || !IsEmpty())
            {
                writer.WriteEndElement();
            }
        }
        #endregion
    }
}
