using System;
using System.Collections.Generic;

using SCLLib;
using Studio.Iec61850Bridge.Interface;

namespace Studio.Iec61850Bridge
{
    /// <summary>
    /// Implementation of SCL file.
    /// </summary>
    public class ASclFile
    {
        private cSCL sclData;
        private List<ISclIed> sclIeds;

        /// <summary>
        /// ASclFile constructor.
        /// </summary>
        /// <param name="filePath">Path to SCL file.</param>
        public ASclFile(string filePath)
        {
            Path = filePath;
            HeaderId = string.Empty;
            sclData = null;
            // The list is filled only by LoadIeds; until then the IED count is zero.
            sclIeds = new List<ISclIed>();
        }

        /// <summary>
        /// ASclFile constructor.
        /// </summary>
        /// <param name="filePath">Path to SCL file.</param>
        /// <param name="isTemporary">True if file is temporary, otherwise false.</param>
        public ASclFile(string filePath, bool isTemporary)
        {
            Path = filePath;
            HeaderId = string.Empty;
            sclData = null;
            sclIeds = new List<ISclIed>();

            IsTemporary = isTemporary;
        }

        /// <summary>
        /// Load IEDs.
        /// </summary>
        /// <returns>True if successful, otherwise false.</returns>
        public bool LoadIeds()
        {
            // Reports failure instead of throwing; the exception is swallowed here so the caller
            // can decide how to report it.
            bool ret = true;

            try
            {
                // The parsed data is created on first use and kept, so IecEdition and later loads
                // reuse it.
                if (sclData == null)
                {
                    sclData = new cSCL(Path);
                }

                cSCLHeaderData sclHeader = sclData.GetSCLHeaderData();
                HeaderId = sclHeader.HeaderID;

                cIEDIdentification[] ieds = sclData.GenerateIEDSummary();
                // LoadIeds clears the list before adding, so a second call replaces the IEDs.
                sclIeds.Clear();
                foreach (cIEDIdentification iedInfo in ieds)
                {
                    sclIeds.Add(new ASclIed(iedInfo));
                }
            }
            catch (Exception)
            {
                // we don't log the error here because this is a critical error
                // the caller will log it as per its own needs

                ret = false;
            }

            return ret;
        }

        /// <summary>
        /// Get number of IEDs.
        /// </summary>
        /// <returns>Number of IEDs.</returns>
        public int GetIedCount()
        {
            return sclIeds.Count;
        }

        /// <summary>
        /// Get specific IED.
        /// </summary>
        /// <param name="index">Index of IED.</param>
        /// <returns>ISclIed object or null if index is out of range.</returns>
        public ISclIed GetIed(int index)
        {
            ISclIed hit = null;
            
            // An out-of-range index, negative included, gives null instead of an exception.
            if (index >= 0 && index < sclIeds.Count)
            {
                hit = sclIeds[index];
            }

            return hit;
        }

        /// <summary>
        /// Path to SCL file.
        /// </summary>
        public string Path { get; }

        /// <summary>
        /// Headed ID of SCL file.
        /// </summary>
        public string HeaderId { get; private set; }

        /// <summary>
        /// True if is SCL file temporary, otherwise false.
        /// </summary>
        public bool IsTemporary { get; }

        /// <summary>
        /// Get iec 61850 edition.
        /// </summary>
        public int IecEdition
        {
            get
            {
                // Reading this property may parse the file the first time, so it can throw for a
                // bad path.
                if (sclData == null)
                {
                    sclData = new cSCL(Path);
                }

                IEC_Edition iecEdition = sclData.Get_IEC_Edition();
                switch (iecEdition)
                {
                    case IEC_Edition.Edition_1: return 1;
                    case IEC_Edition.Edition_2: return 2;
                    // Any edition other than 1 or 2 is reported as 0.
                    default: return 0;
                }
            }
        }
    }
}
