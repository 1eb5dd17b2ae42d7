namespace Studio.Data.Facade.FilesManagement.FileEditorsGroups
{
	/// <summary>
	/// Interface for managing the registered groups of file editors.
	/// </summary>
    public interface IEditorsGroupsManager
    {
        #region Methods

        /// <summary>
        /// Groups are registered under a name. The same name is then used to unregister, index and
        /// query them.
        /// </summary>
        void RegisterGroup(string name, IFileEditorsGroup editorsGroup);

        void UnregisterGroup(string name);

        /// <summary>
        /// Returns the group stored under the name, typed as object.
        /// </summary>
        object this[string name] { get; }

        /// <summary>
        /// Check this before using the indexer on a name that may not be registered.
        /// </summary>
        bool Contains(string name);

        #endregion
	}
}
