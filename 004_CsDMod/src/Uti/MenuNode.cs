using System;

namespace CsDMod.Uti
{
    /// <summary>
    /// Class holding menu section/submenu information
    /// </summary>
    public class MenuNode
    {
        //individual identification
        public string Key
        {
            get { return m_strKey; }
            set { m_strKey = value; }
        }
        //Menü/submenu name
        public string NodeName
        {
            get { return m_strNodeName; }
            set { m_strNodeName = value; }
        }
        //section number
        public string SectionNr
        {
            get { return m_strKapNr; }
            set { m_strKapNr = value; }
        }
        //lower MP index border
        public int FirstMP
        {
            get { return m_FirstMP; }
            set { m_FirstMP = value; }
        }
        //upper MP index border
        public int LastMP
        {
            get { return m_LastMP; }
            set { m_LastMP = value; }
        }
        //sequential number in original menu
        public int SequenceNrInSection
        {
            get { return m_SequenceNrInSection; }
            set { m_SequenceNrInSection = value; }
        }

        //private fields
        private string m_strKey = "";
        private string m_strNodeName = "";
        private string m_strKapNr = "";
        /// <summary>
        /// -1 in FirstMP, LastMP and SequenceNrInSection marks a value that was not set.
        /// </summary>
        private int m_FirstMP = -1;
        private int m_LastMP = -1;
        private int m_SequenceNrInSection = -1;

        /// <summary>
        /// Constructor to create a new node
        /// </summary>
        /// <param name="key">unique key</param>
        /// <param name="nodeName">section name</param>
        /// <param name="sectionNr">section number</param>
        /// <param name="firstMP">index of first member for search area</param>
        /// <param name="lastMP">index of last member for search area</param>
        /// <param name="sequenceNrInSection">sequential number in original menu</param>
        public MenuNode(String key, String nodeName, String sectionNr, int firstMP, int lastMP, int sequenceNrInSection)
        {
            this.Key = key;
            this.NodeName = nodeName;
            this.SectionNr = sectionNr;
            this.FirstMP = firstMP;
            this.LastMP = lastMP;
            this.SequenceNrInSection = sequenceNrInSection;
        }
    }
}
