using System.Collections.Generic;
using System.Collections.ObjectModel;
using Melrovex.DescriptionReader.Data;

namespace TORVATRA.Driver.Interface
{
	/// <summary>
	/// A device type with its languages, groups and model files.
	/// </summary>
	public interface IType : IElement
	{
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
		string Name
        {
            get;
            set;
        }

        /// <summary>
        /// Name of protocol (Courier, Modbus, IEC103)
        /// </summary>
        string Protocol
        {
            get;
            set;
        }

        /// <summary>
        /// supplier names
        /// </summary>
        string Suppliers
        {
            get;
            set;
        }

        /// <summary>
        /// datamodel is loaded
        /// </summary>
        bool IsLoaded
        {
            get;
        }

        /// <summary>
        /// is selected
        /// </summary>
        bool SelectedForTemplate
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the size of the type.
        /// </summary>
        /// <value>The size.</value>
        long Size
        {
            get;
        }

        /// <summary>
        /// Gets the size of the selected.
        /// </summary>
        /// <value>The size of the selected.</value>
        long SelectedSize
        {
            get;
        }

        /// <summary>
        /// Gets the size of the description.
        /// </summary>
        /// <value>The size of the description.</value>
        int DescriptionSize
        {
            get;
        }

        /// <summary>
        /// the element is counted
        /// </summary>
        bool Counted { get; set; }
		
        /// <summary>
        /// Gets the languages.
        /// </summary>
        /// <value>The languages.</value>
        List<ILanguage> AvalibleLanguages
        {
            get;
        }

        /// <summary>
        /// returns te languages
        /// </summary>
        ReadOnlyCollection<ILanguage> AvalibleLanguagesAsReadOnly
        {
            get;
        }

        /// <summary>
        /// Languages given as plain name strings.
        /// </summary>
        ReadOnlyCollection<string> AvalibleLanguagesAsReadOnlyStrings
        {
            get;
        }

        /// <summary>
        /// Gets the device group ids.
        /// </summary>
        List<IGroupDescription> GroupList
        {
            get;
        }

        /// <summary>
        /// List of GroupDescriptions, which could only read
        /// </summary>
        ReadOnlyCollection<IGroupDescription> GroupListAsReadOnly
        {
            get;
        }

        /// <summary>
        /// Returns modelfiles only which has selected ones
        /// </summary>
        ReadOnlyCollection<IModelFile> SelectedModelFilesAsReadOnly
        {
            get;
        }

        /// <summary>
        /// returns modelfiles only which has not selected ones
        /// </summary>
        ReadOnlyCollection<IModelFile> NotSelectedModelFilesAsReadOnly
        {
            get;
        }

        /// <summary>
        /// store the data model informations when the its element is listed
        /// </summary>
        List<IModelFile> ModelFiles { get; }

        /// <summary>
        /// store the data model informations when the its element is listed
        /// </summary>
        ReadOnlyCollection<IModelFile> ModelFilesAsReadOnly { get; }

        /// <summary>
        /// the element can has more version, this is the loist of one version.
        /// </summary>
        Dictionary<string, List<IModelFile>> VersionList { get; }

        /// <summary>
        /// Gets the layout container needed by the FolderDescriptionMatrix_Controller
        /// </summary>
        void GetGroup(GroupContainer container);

        /// <summary>
        /// Gets the Language By Name.
        /// </summary>
        /// <param name="language">The language.</param>
        /// <returns></returns>
        ILanguage GetLanguageByName(string language);

        /// <summary>
        /// Gets the model files by language.
        /// </summary>
        /// <param name="language">The language.</param>
        /// <returns></returns>
        ReadOnlyCollection<IModelFile> GetModelFilesByLanguage(string language);

        /// <summary>
        /// Determines whether the specified language is selected.
        /// </summary>
        /// <param name="language">The language.</param>
        /// <returns>
        /// 	<c>true</c> if the specified language is selected; otherwise, <c>false</c>.
        /// </returns>
        bool IsLanguageSelected(string language);

        /// <summary>
        /// Sets the selected.
        /// </summary>
        /// <param name="selected">if set to <c>true</c> [selected].</param>
        /// <param name="language">The language.</param>
        /// <returns></returns>
        bool  SetLanguageSelected(bool selected, string language);        

        /// <summary>
        /// Size of the files that sit outside any version.
        /// </summary>
        long NotVersionedFileSize { get; set; }

        /// <summary>
        /// Parent type, which may be null.
        /// </summary>
        IType Parent { get; set; }
    }
}
