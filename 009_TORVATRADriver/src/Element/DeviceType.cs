using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Melrovex.DescriptionReader.Data;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Element
{
    /// <summary>
    /// A device type (model) of one protocol: its languages, model files, versions and description groups.
    /// </summary>
    [Serializable]
    public class DeviceType : IType
    {
        private List<ILanguage> mLanguages = new List<ILanguage>();
        private List<IGroupDescription> mGroups = new List<IGroupDescription>();
        private List<IModelFile> mModelFiles = new List<IModelFile>();
        private Dictionary<string, List<IModelFile>> mVersionList = new Dictionary<string, List<IModelFile>>();
        private bool mSelected;

        public DeviceType(string name, string protocol)
        {
            Name = name;
            Protocol = protocol;
        }

        /// <summary>
        /// A new, empty type with the name, protocol and suppliers of the given one, and its groups from the container.
        /// </summary>
        public DeviceType(IType type, GroupContainer container)
            : this(type.Name, type.Protocol)
        {
            Suppliers = type.Suppliers;
            if (container != null)
            {
                GetGroup(container);
            }
        }

        public string Name { get; set; }

        public string Protocol { get; set; }

        public string Suppliers { get; set; }

        /// <summary>
        /// Selecting or deselecting the type does the same to its languages and model files.
        /// </summary>
        public bool Selected
        {
            get { return mSelected; }
            set
            {
                mSelected = value;
                mLanguages.ForEach(l => l.Selected = value);
                mModelFiles.ForEach(m => m.Selected = value);
            }
        }

        public bool SelectedForTemplate { get; set; }

        public bool Counted { get; set; }

        public long NotVersionedFileSize { get; set; }

        public IType Parent { get; set; }

        public bool IsLoaded
        {
            get { return mModelFiles.Count != 0; }
        }

        /// <summary>
        /// Size of all languages (as the index gives them).
        /// </summary>
        public long Size
        {
            get { return mLanguages.Sum(l => l.Size); }
        }

        /// <summary>
        /// Size of the selected languages.
        /// </summary>
        public long SelectedSize
        {
            get { return mLanguages.Where(l => l.Selected).Sum(l => l.Size); }
        }

        public int DescriptionSize
        {
            get { return mGroups.Count; }
        }

        public List<ILanguage> AvalibleLanguages
        {
            get { return mLanguages; }
        }

        public ReadOnlyCollection<ILanguage> AvalibleLanguagesAsReadOnly
        {
            get { return mLanguages.AsReadOnly(); }
        }

        public ReadOnlyCollection<string> AvalibleLanguagesAsReadOnlyStrings
        {
            get { return mLanguages.Select(l => l.Name).ToList().AsReadOnly(); }
        }

        public List<IGroupDescription> GroupList
        {
            get { return mGroups; }
        }

        public ReadOnlyCollection<IGroupDescription> GroupListAsReadOnly
        {
            get { return mGroups.AsReadOnly(); }
        }

        public List<IModelFile> ModelFiles
        {
            get { return mModelFiles; }
        }

        public ReadOnlyCollection<IModelFile> ModelFilesAsReadOnly
        {
            get { return mModelFiles.AsReadOnly(); }
        }

        public ReadOnlyCollection<IModelFile> SelectedModelFilesAsReadOnly
        {
            get { return mModelFiles.FindAll(m => m.Selected).AsReadOnly(); }
        }

        public ReadOnlyCollection<IModelFile> NotSelectedModelFilesAsReadOnly
        {
            get { return mModelFiles.FindAll(m => !m.Selected).AsReadOnly(); }
        }

        public Dictionary<string, List<IModelFile>> VersionList
        {
            get { return mVersionList; }
        }

        /// <summary>
        /// Adds the description of every group of the container that lists this type.
        /// </summary>
        public void GetGroup(GroupContainer container)
        {
            if (container == null || container.GroupList == null)
            {
                return;
            }

            foreach (Group group in container.GroupList)
            {
                if (group.TypesList == null)
                {
                    continue;
                }

                foreach (GroupType groupType in group.TypesList)
                {
                    if (string.Equals(groupType.Name, Name, StringComparison.InvariantCultureIgnoreCase))
                    {
                        mGroups.Add(new GroupDescription(group.Name, groupType.Description));
                    }
                }
            }
        }

        public ILanguage GetLanguageByName(string language)
        {
            return mLanguages.Find(l => string.Equals(l.Name, language, StringComparison.InvariantCultureIgnoreCase));
        }

        public ReadOnlyCollection<IModelFile> GetModelFilesByLanguage(string language)
        {
            return mModelFiles.FindAll(m => string.Equals(m.Language, language, StringComparison.InvariantCultureIgnoreCase)).AsReadOnly();
        }

        public bool IsLanguageSelected(string language)
        {
            ILanguage found = GetLanguageByName(language);
            return found != null && found.Selected;
        }

        /// <summary>
        /// Selects or deselects the language and its model files; false when the type has no such language.
        /// </summary>
        public bool SetLanguageSelected(bool selected, string language)
        {
            ILanguage found = GetLanguageByName(language);
            if (found == null)
            {
                return false;
            }

            found.Selected = selected;
            foreach (IModelFile modelFile in GetModelFilesByLanguage(language))
            {
                modelFile.Selected = selected;
            }
            return true;
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
