using System;
using System.Xml.Serialization;

namespace Melrovex.DescriptionReader.Data
{
    /// <summary>
    /// This is the class for persisting each element in the group.
    /// </summary>
    [Serializable]
    public class GroupType
    {
        private string mName;
        private string mDescription;

        /// <summary>
        /// This is used to get the and set the name of the type.
        /// </summary>
        [XmlAttribute]
        public string Name
        {
            get
            {
                // Spaces are stripped on every read, and the stored value is changed too, so names
                // from the text listing lose inner spaces when saved.
                if (mName.Contains(" "))
                {
                    mName = mName.Replace(" ", string.Empty);
                }
                return mName;
            }
            set
            {
                mName = value;
            }
        }

        /// <summary>
        /// This is used to get the and set the type of description.
        /// </summary>
        public string Description
        {
            get { return mDescription; }
            set { mDescription = value; }
        }
        /// <summary>
        /// Needed by XmlSerializer; the name stays null, and reading Name then throws.
        /// </summary>
        public GroupType()
        {
        }

        /// <summary>
        /// This method is used to initialize the type.
        /// </summary>
        /// <param name="name">The type's name that will be displayed in TE.</param>
        /// <param name="description">This is used to give details about particular type.</param>
        public GroupType(string name, string description)
        {
            mName = name;
            mDescription = description;
        }
    }
}
