/*
 * Parses decoded file header text at fixed columns into a revision, an external revision, date
 * text and a language name found through a small code table. Only Rev and DateTime take part in
 * XML serialization, because ExternalRev and Language are marked XmlIgnore. Clone copies all four
 * stored values.
 */
using System;
using System.Xml.Serialization;

namespace TORVATRA.Driver.ModelFile.IEC103
{
    [Serializable]
    public class IEC103FileHeader
    {
        #region private fields

        String mDateTime;
        String mRev;
        String mExternalRev;
        String mLanguage;
        #endregion

        #region Properties

        public string Rev
        {
            get { return mRev; }
            set { mRev = value; }
        }

        [XmlIgnore]
        public string ExternalRev
        {
            get { return mExternalRev; }
            set { mExternalRev = value; }
        }

        public string DateTime
        {
            get { return mDateTime; }
            set { mDateTime = value; }
        }

        [XmlIgnore]
        public string Language
        {
            get { return mLanguage; }
            set { mLanguage = value; }
        }

        #endregion

        /// <summary>
        /// A flat list of pairs: each even index holds a three-digit code string, and the following
        /// odd index holds its language name.
        /// </summary>
        readonly String[] languageTable = new String[]{   "049", "German",   "044", "English",   
                                                            "033", "French",   "034", "Spanish",   
                                                            "048", "Polish",   "007", "Russian",   
                                                            "086", "Chinese",   "351", "Portuguese",   
                                                            "031", "Dutch",   "039", "Italian",   
                                                            "040", "Romanian",   "045", "Danish",   
                                                            "046", "Swedish",   "047", "Norwegian",   
                                                            "090", "Turkish",   "036", "Hungarian",   
                                                            "358", "Finnish",   
                                                            "359", "Bulgarian ",   
                                                            "385", "Croatian ",   
                                                            "380", "Ukrainian ",   
                                                            "386", "Slovenian",   
                                                            "420", "Czech",   
                                                            "032", "Belgian",   
                                                            "030", "Greek"    };

        /// <summary>
        /// Needs a non-null array of at least 44 chars, since the language column ends at index 43,
        /// and no length checks are made. The DateTime column (21..38) overlaps the ExternalRev
        /// column (32..35). The trimmed 4-char language field is compared with each code; for
        /// example, "044 " trims to "044" and yields "English". With no match, mLanguage stays
        /// null.
        /// </summary>
        public IEC103FileHeader(char[] fileHeader)
        {
            mDateTime = new String(fileHeader, 21, 18).Trim();
            mRev = new String(fileHeader, 5, 4).Trim();
            mExternalRev = new String(fileHeader, 32, 4).Trim();
            String language = new String(fileHeader, 40, 4).Trim();
            for (int i = 0; i < languageTable.Length; i += 2)
            {
                if (languageTable[i].Equals(language))
                {
                    mLanguage = languageTable[i + 1];
                    break;
                }
            }
        }

        /// <summary>
        /// Fields stay null until they are set; IEC103.ReadXml uses this and fills only Rev and
        /// DateTime.
        /// </summary>
        public IEC103FileHeader()
        {
        }

        #region Clone
        /// <summary>
        /// Copies all four values field by field into a new header, including the XmlIgnore ones.
        /// </summary>
        public IEC103FileHeader Clone()
        {
            var newHeader = new IEC103FileHeader
            {
                mDateTime = mDateTime,
                mRev = mRev,
                mExternalRev = mExternalRev,
                mLanguage = mLanguage
            };

            return newHeader;
        }
        #endregion
    }
}
