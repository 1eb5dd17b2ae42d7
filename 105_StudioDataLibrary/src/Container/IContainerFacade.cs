using System;
using A = Studio.Data.Library.Device.Connection;
using B = Studio.Data.Model;
using C = Studio.Data.Model.Events;
using D = Studio.Data.Model.Configuration;

namespace Studio.Data.Library.Container
{
	/// <summary>
	/// Facade over the data container; element and storage operations raise paired events, an
	/// "-ing" event before the change and an "-ed" event after it.
	/// </summary>
	public interface IContainerFacade
	{
        /// <summary>
		/// Get or sets application version associated with the container.
		/// </summary>
		string AppVersion { get; set; }

        /// <summary>
        /// Gets data container.
        /// </summary>
        D.DataContainer Container { get; }

        /// <summary>
		/// Gets or sets schema used for xml validation.
		/// </summary>
		string ValidationSchema { get; set; }

        /// <summary>
        /// Copying an element.
        /// </summary>
        event EventHandler<C.OperationEventArgs> ElementCopying;

        /// <summary>
        /// Element deleted.
        /// </summary>
        event EventHandler<C.OperationEventArgs> ElementDeleted;

        /// <summary>
        /// Deleting an element.
        /// </summary>
        event EventHandler<C.OperationEventArgs> ElementDeleting;

        /// <summary>
        /// Determines whether an element is present in a storage outside of this application.
        /// </summary>
        event EventHandler<C.ElementExistsEventArgs> ElementExists;

        /// <summary>
        /// Element inserted.
        /// </summary>
        event EventHandler<C.OperationEventArgs> ElementInserted;

        /// <summary>
        /// Inserting an element.
        /// </summary>
        event EventHandler<C.OperationEventArgs> ElementInserting;

        /// <summary>
        /// Element updated.
        /// </summary>
        event EventHandler<C.UpdateOperationEventArgs> ElementUpdated;

        /// <summary>
        /// Updating an element.
        /// </summary>
        event EventHandler<C.UpdateOperationEventArgs> ElementUpdating;

        /// <summary>
        /// Occurs when a storage requires a password.
        /// </summary>
        event EventHandler<C.PasswordEventArgs> PasswordNeeded;

        /// <summary>
		/// Storage created.
		/// </summary>
		event EventHandler<C.OperationEventArgs> StorageCreated;

		/// <summary>
		/// Storage loaded.
		/// </summary>
		event EventHandler<C.OperationEventArgs> StorageLoaded;

		/// <summary>
		/// Storage loading.
		/// </summary>
		event EventHandler<C.OperationEventArgs> StorageLoading;

		/// <summary>
		/// Storage removed.
		/// </summary>
		event EventHandler<C.OperationEventArgs> StorageRemoved;

		/// <summary>
		/// Storage unloaded.
		/// </summary>
		event EventHandler<C.OperationEventArgs> StorageUnloaded;

		/// <summary>
		/// Storage unloading.
		/// </summary>
		event EventHandler<C.OperationEventArgs> StorageUnloading;

        /// <summary>
        /// Attaches a nonexistent storage, if it is an automatic link target
        /// </summary>
        D.DataStorage AttachStorage(string name, string description, string path, string password);

        /// <summary>
        /// Moves the default flag from one element to another; the result tells whether the change
        /// was made.
        /// </summary>
        bool ChangeDefaultElement(B.IElement oldDefault, B.IElement newDefault);

        /// <summary>
        /// Returns the element that is the default for the given element.
        /// </summary>
        B.IElement GetDefaultElement(B.IElement element);

        /// <summary>
        /// Returns the element that would follow the given one as default, for example when the
        /// current default goes away.
        /// </summary>
        B.IElement GetNextDefaultElement(B.IElement element);

        /// <summary>
        /// Deletes all elements from container.
        /// </summary>
        void Clear();

        /// <summary>
        /// Resolves if container contains the element. 
        /// </summary>
        /// <param name="element">Tested element.</param>
        bool Contains(B.IElement element);

        /// <summary>
        /// Copies database element into selected group.
        /// </summary>
        /// <param name="element">Endpoint element.</param>
        /// <param name="newParent">Parent group.</param>
        /// <returns>Copy of endpoint element.</returns>
        B.IElement Copy(B.IDatabaseElement element, B.IElement newParent);

        /// <summary>
        /// Creates a storage.
        /// </summary>
        D.DataStorage CreateStorage(string name, string description, string path, string password);

        /// <summary>
		/// Creates a storage directly on database without adding to container. This method
		/// was added for situations when we need DataStorage data which are situated
		/// on server and nobody wants deserialize them and add into actual container.
		/// </summary>
		D.DataStorage CreateStorageDB(D.DataStorage storage);

        /// <summary>
        /// Deletes an element
        /// </summary>
        void Delete(B.IElement element, bool removeFromDisk = true);

        /// <summary>
        /// Deletes the storage.
        /// </summary>
        void DeleteStorage(D.DataStorage storage);

        /// <summary>
        /// Finds element by path.
        /// </summary>
        B.IElement FindByPath(string path);

        /// <summary>
        /// Returns backslash separated names of all parents.
        /// </summary>
        string GetFullPath(B.IElement element);

        /// <summary>
        /// Inserts new element and update relationship between endpoint element and parent group.
        /// </summary>
        /// <param name="element">Endpoint element.</param>
        /// <param name="parent">Parent group.</param>
        void Insert(B.IDatabaseElement element, B.IElement parent);

        /// <summary>
        /// Loads the storage and add it as a child of the container.
        /// </summary>
        void LoadStorage(D.DataStorage storage);

        /// <summary>
        /// Performs login procedure according to storage kind.
        /// </summary>
        void LoginStorage(D.DataStorage storage, D.ACUser acuser);

        /// <summary>
        /// Moves a database element from original parent group into new group.
        /// </summary>
        /// <param name="element">Endpoint element.</param>
        /// <param name="newParent">New parent group.</param>
        /// <returns>Moved element.</returns>
        B.IElement Move(B.IDatabaseElement element, B.IElement newParent);

        /// <summary>
        /// Raises the update event for an element outside the Update path, so listeners can
        /// refresh.
        /// </summary>
        void RaiseUpdateEvent(B.IElement element);

        /// <summary>
        /// Removes the storage.
        /// </summary>
        void RemoveStorage(D.DataStorage storage);

        /// <summary>
        /// Unloads the storage.
        /// </summary>
        void UnloadStorage(D.DataStorage storage);

        /// <summary>
        /// Renames the label then update the storage.
        /// </summary>
        bool RenameStorage(D.DataStorage storage, string newLabel);

        /// <summary>
        /// Updates an element differencing by its current properties.
        /// </summary>
        void Update(B.IElement elementShadow, B.IElement element);

        /// <summary>
        /// Updates an element directly without json validation.
        /// </summary>
        void UpdateAsync(B.IElement elementShadow, B.IElement element);
    }
}
