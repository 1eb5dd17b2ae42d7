using System;
using System.Collections.ObjectModel;
using System.Xml.Serialization;

namespace Melrovex.DescriptionReader.Data
{
    /// <summary>
    /// This is the class which holds the elements.
    /// </summary>
    [Serializable]
    public class GroupContainer
    {
        /// <summary>
        /// Version defaults to empty rather than null, so a container without the attribute
        /// serializes without it.
        /// </summary>
        private string mVersion = string.Empty;
        private System.Collections.Generic.List<Data.Group> mGroupList;

        /// <summary>
        /// This is used to get and set the version of the Xml file.
        /// </summary>
        [XmlAttribute(AttributeName = "Version")]
        public string Version
        {
            get { return mVersion; }
            set { mVersion = value; }
        }

        /// <summary>
        /// This is used to get and set the Group list.
        /// </summary>
        [XmlArray(ElementName = "Groups")]
        public System.Collections.Generic.List<Data.Group> GroupList
        {
            get { return mGroupList; }
            set { mGroupList = value; }
        }

        /// <summary>
        /// This is used to get the Read only property of the Group list.
        /// </summary>
        [XmlIgnore]
        public ReadOnlyCollection<Group> GroupListAsReadOnly => mGroupList.AsReadOnly();
        public GroupContainer()
        {
        }
    }
}
