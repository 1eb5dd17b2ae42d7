using System;
using System.Collections.ObjectModel;
using System.Xml.Serialization;

namespace Melrovex.DescriptionReader.Data
{
    /// <summary>
    /// This is a class for Holding the types in a particular group.
    /// </summary>
    [Serializable]
    public class Group
    {
        private string mName;
        private System.Collections.Generic.List<Data.GroupType> mGroupTypeList;

        /// <summary>
        /// This is used to get and set the name of the group.
        /// </summary>
        [XmlAttribute]
        public string Name
        {
            get
            {
                return mName;
            }
            set
            {
                mName = value;
            }
        }

        /// <summary>
        /// This is used to get and set the  group type list.    
        /// </summary>
        [XmlArray(ElementName = "Types")]
        [XmlArrayItem(ElementName = "Type")]
        public System.Collections.Generic.List<Data.GroupType> TypesList
        {
            get
            {
                return mGroupTypeList;
            }
            set
            {
                mGroupTypeList = value;
            }
        }

        /// <summary>
        /// This is the read only property of the TypesList.
        /// </summary>
        [XmlIgnore]
        public ReadOnlyCollection<GroupType> TypesListAsReadOnly => mGroupTypeList.AsReadOnly();
        /// <summary>
        /// The parameterless constructor is used by XmlSerializer; it leaves TypesList null until a
        /// list is deserialized or assigned.
        /// </summary>
        public Group()
        {
        }

        /// <summary>
        /// This method is used to initialize the Grouped element in the xml file.
        /// </summary>
        /// <param name="name"> The Grouped element.</param>
        public Group(string name)
        {
            // Groups built by name always start with an empty, non-null type list.
            mGroupTypeList = new System.Collections.Generic.List<Data.GroupType>();
            mName = name;
        }
    }
}
