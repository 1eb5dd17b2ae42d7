namespace Studio.Data.Facade.FilesManagement.FileEditorsGroups
{
	/// <summary>
	/// Interface implemented by classes that register a group of file editors in the Editor manager.
	/// </summary>
    public interface IFileEditorsGroup
    {
        #region Methods

        /// <summary>
        /// Returns whether editors were changed by the repair, using the given files manager.
        /// </summary>
        bool RepairEditors(IFilesManager fm);

        #endregion
	}
}
