/*
 * Maps the template XML for XmlSerializer. The root Curve_Templates holds three lists:
 * Template_Names with Template entries, CurveDefinitions with CurveDef entries, and
 * Help_Info_Boxes with Help_Box entries. A Template links to its CurveDef through equal id
 * attributes, and to its Help_Box through its hlp attribute matching the box id. Names and help
 * texts are lang elements, each with an id and one or more Text lines. The collection types add
 * the id lookups used when templates are built.
 */
#region NameSpaces
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
#endregion 

namespace Studio.Tools.CCT.Data.Templates
{
    [XmlRoot("Curve_Templates")]
    public class XML_CurveTemplates
    {
        /// <summary>
        /// Filling all three lists here means a document lacking one of the wrapper elements leaves
        /// an empty collection rather than null.
        /// </summary>
        public XML_CurveTemplates()
        {
            this.mTemplateNames = new XML_TemplateNamesCollection();
            this.mCurveDefinitions = new XML_CurveDefinitionsCollection();
            this.mHelpInfoBoxes = new XML_HelpInfoBoxesCollection();
        }

        private XML_TemplateNamesCollection mTemplateNames;
        /// <summary>
        /// XmlArray with XmlArrayItem means a wrapper element holding the items, as in
        /// &lt;Template_Names&gt;&lt;Template .../&gt;&lt;/Template_Names&gt;.
        /// </summary>
        [XmlArray("Template_Names")]
        [XmlArrayItem("Template")]
        public XML_TemplateNamesCollection TemplateNames
        {
            get
            {
                return this.mTemplateNames;
            }
            set
            {
                this.mTemplateNames = value;
            }
        }

        private XML_CurveDefinitionsCollection mCurveDefinitions;
        [XmlArray("CurveDefinitions")]
        [XmlArrayItem("CurveDef")]
        public XML_CurveDefinitionsCollection CurveDefinitions
        {
            get
            {
                return this.mCurveDefinitions;
            }
            set
            {
                this.mCurveDefinitions = value;
            }
        }

        private XML_HelpInfoBoxesCollection mHelpInfoBoxes;
        [XmlArray("Help_Info_Boxes")]
        [XmlArrayItem("Help_Box")]
        public XML_HelpInfoBoxesCollection HelpInfoBoxes
        {
            get
            {
                return this.mHelpInfoBoxes;
            }
            set
            {
                this.mHelpInfoBoxes = value;
            }
        }

    }

    #region Template Names
    public class XML_TemplateNamesCollection : List<XML_TemplateItem>
    {
        public XML_TemplateNamesCollection()
        {
        }
    }   

    public class XML_TemplateItem
    {
        private string mId;
        /// <summary>
        /// This id selects the matching CurveDef and becomes Template.Id.
        /// </summary>
        [XmlAttribute("id")]
        public string Id
        {
            get
            {
                return this.mId;
            }
            set
            {
                this.mId = value;
            }
        }

        private string mHelpBoxId;
        /// <summary>
        /// Must equal the id of a Help_Box; building the Template fails when no box has it.
        /// </summary>
        [XmlAttribute("hlp")]
        public string HelpBoxId
        {
            get
            {
                return this.mHelpBoxId;
            }
            set
            {
                this.mHelpBoxId = value;
            }
        }

        private XML_TranslationsCollection mNamesCollection;
        /// <summary>
        /// XmlElement on a list means repeated &lt;lang&gt; children directly under
        /// &lt;Template&gt;, with no wrapper element.
        /// </summary>
        [XmlElement("lang")]
        public XML_TranslationsCollection NamesCollection
        {
            get
            {
                return this.mNamesCollection;
            }
            set
            {
                this.mNamesCollection = value;
            }
        }
    }
    #endregion Template Names

    #region Curve Definitions

    public class XML_CurveDefinitionsCollection: List<XML_CurveDefinitionItem>
    {
        /// <summary>
        /// Uses string ==, which is ordinal and case-sensitive, and returns the first match. A
        /// template id with no definition gets null.
        /// </summary>
        internal XML_CurveDefinitionItem GetCurveDefinition(string templateId)
        {
            foreach (XML_CurveDefinitionItem item in this)
            {
                if (item.Id == templateId)
                    return item;                
            }
            return null;
        }
    }

    public class XML_CurveDefinitionItem
    {        
        private string mId;
        [XmlAttribute("id")]
        public string Id
        {
            get
            {
                return this.mId;
            }
            set
            {
                this.mId = value;
            }
        }

        private XML_CurrentRangeItem mCurrentRange;
        /// <summary>
        /// Template.CurveCharacteristicType compares these bounds: a start above the end counts as
        /// a reset curve.
        /// </summary>
        [XmlElement("Current_range")]
        public XML_CurrentRangeItem CurrentRange
        {
            get
            {
                return this.mCurrentRange;
            }
            set
            {
                this.mCurrentRange = value;
            }
        }

        private Xml_PointsCollection mRanges;
        [XmlElement("Points")]
        public Xml_PointsCollection Points
        {
            get
            {
                return this.mRanges;
            }
            set
            {
                this.mRanges = value;
            }
        }

        /// <summary>
        /// XmlSerializer needs this parameterless constructor. When the XML omits parts, it
        /// supplies an empty id, a 0-to-0 range and an empty points set.
        /// </summary>
        public XML_CurveDefinitionItem()
        {
            this.mCurrentRange = new XML_CurrentRangeItem();
            this.mRanges = new Xml_PointsCollection();
            this.mId = string.Empty;
        }
        /// <summary>
        /// Stores the given references as they are, so null arguments stay null.
        /// </summary>
        public XML_CurveDefinitionItem(XML_CurrentRangeItem range, Xml_PointsCollection pts, string Id)
        {
            this.mCurrentRange = range;
            this.mRanges = pts;
            this.mId = Id;
        }
    }

    public class XML_CurrentRangeItem
    {
        private double mStart;
        [XmlAttribute("start")]
        public double Start
        {
            get
            {
                return this.mStart;
            }
            set
            {
                this.mStart = value;
            }
        }

        private double mEnd;
        [XmlAttribute("end")]
        public double End
        {
            get
            {
                return this.mEnd;
            }
            set
            {
                this.mEnd = value;
            }
        }

        public XML_CurrentRangeItem(double start, double end)
        {
            this.mStart = start;
            this.mEnd = end;
        }
        /// <summary>
        /// Lets XmlSerializer create the item; both bounds default to 0.
        /// </summary>
        public XML_CurrentRangeItem()
            : this(0.0, 0.0)
        {

        }
    }

    public class Xml_PointsCollection
    {
        /// <summary>
        /// total_number is read as given. Nothing here checks it against the number of Range
        /// elements.
        /// </summary>
        private int mTotalNumberOfPoints;
        [XmlAttribute("total_number")]
        public int TotalNumberOfPoints
        {
            get
            {
                return this.mTotalNumberOfPoints;
            }
            set
            {
                this.mTotalNumberOfPoints = value;
            }
        }

        /// <summary>
        /// A public field serialized as repeated &lt;Range&gt; children directly under
        /// &lt;Points&gt;.
        /// </summary>
        [XmlElement("Range")]
        public List<Xml_RangeItem> Ranges;
    }

    public class Xml_RangeItem
    {
        private double mIstart;
        [XmlAttribute("Istart")]
        public double Istart
        {
            get
            {
                return this.mIstart;
            }
            set
            {
                this.mIstart = value;
            }
        }

        private double mIend;
        [XmlAttribute("Iend")]
        public double Iend
        {
            get
            {
                return this.mIend;
            }
            set
            {
                this.mIend = value;
            }
        }

        private double mValue;
        /// <summary>
        /// XmlText makes the element's content the value, as in &lt;Range Istart="1"
        /// Iend="2"&gt;0.5&lt;/Range&gt;. XmlSerializer parses it with XML number rules, so a dot
        /// is the decimal mark in every culture.
        /// </summary>
        [XmlText]
        public double Value
        {
            get
            {
                return this.mValue;
            }
            set
            {
                this.mValue = value;
            }
        }
    }
    #endregion Curve Definitions

    #region HelpInfoBoxes

    public class XML_HelpInfoBoxesCollection: List<XML_HelpBoxItem>
    {
        /// <summary>
        /// Calls Equals on each item's own HelpBoxId, so an item without an id attribute throws
        /// before later items are reached. A null id argument matches nothing and returns null.
        /// </summary>
        internal XML_HelpBoxItem GetHelpBox(string id)
        {
            foreach (XML_HelpBoxItem item in this)
            {
                if (item.HelpBoxId.Equals(id))
                    return item;
            }
            return null;
        }
    }

    public class XML_HelpBoxItem
    {
        private string mHelpBoxId;
        [XmlAttribute("id")]
        public string HelpBoxId
        {
            get
            {
                return this.mHelpBoxId;
            }
            set
            {
                this.mHelpBoxId = value;
            }
        }

        private XML_TranslationsCollection mTranslations;
        /// <summary>
        /// Repeated &lt;lang&gt; children of &lt;Help_Box&gt;, laid out the same way as a
        /// Template's names.
        /// </summary>
        [XmlElement("lang")]
        public XML_TranslationsCollection Translations
        {
            get
            {
                return this.mTranslations;
            }
            set
            {
                this.mTranslations = value;
            }
        }
    }

    public class XML_TranslationsCollection : List<XML_TranslationItem>
    {
        public XML_TranslationsCollection()
        {
        }
    }
    
    public class XML_TranslationItem
    {
        private string mId;
        [XmlAttribute("id")]
        public string Id
        {
            get
            {
                return this.mId;
            }
            set
            {
                this.mId = value;
            }
        }

        private List<string> mTexts;
        /// <summary>
        /// Repeated &lt;Text&gt; children, one per line of text; TextsAsString joins them.
        /// </summary>
        [XmlElement("Text")]
        public List<string> Texts
        {
            get
            {
                return this.mTexts;
            }
            set
            {
                this.mTexts = value;
            }
        }

        /// <summary>
        /// Joins Texts with the delimiter, e.g. ["A","B"] with " " gives "A B". A null or empty Texts
        /// list gives an empty string.
        /// </summary>
        public string TextsAsString(string delimiter)
        {
            // A null or empty delimiter joins without a separator, so ["A","B"] gives "AB".
            if (String.IsNullOrEmpty(delimiter))
                delimiter = string.Empty;

            string result = string.Empty;
            if (Texts == null || Texts.Count == 0)
                return result;
            for (int i = 0; i < Texts.Count - 1; i++)
            {
                result += String.Format("{0}{1}", Texts[i], delimiter);
            }
            result += Texts[Texts.Count - 1];
            return result;
        }
    }
    #endregion HelpInfoBoxes
}
