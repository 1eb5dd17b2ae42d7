using System;
using Studio.Data.Facade;
using Studio.Data.Library.Container;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Events;

namespace StudioModules.Tests
{
    /// <summary>Container double for the data facade (no storage database here): holds nothing.</summary>
    internal class ContainerDouble : IContainerFacade
    {
        public string AppVersion { get; set; }
        public DataContainer Container { get; } = new DataContainer();
        public string ValidationSchema { get; set; }
#pragma warning disable 67
        public event EventHandler<OperationEventArgs> ElementCopying;
        public event EventHandler<OperationEventArgs> ElementDeleted;
        public event EventHandler<OperationEventArgs> ElementDeleting;
        public event EventHandler<ElementExistsEventArgs> ElementExists;
        public event EventHandler<OperationEventArgs> ElementInserted;
        public event EventHandler<OperationEventArgs> ElementInserting;
        public event EventHandler<UpdateOperationEventArgs> ElementUpdated;
        public event EventHandler<UpdateOperationEventArgs> ElementUpdating;
        public event EventHandler<PasswordEventArgs> PasswordNeeded;
        public event EventHandler<OperationEventArgs> StorageCreated;
        public event EventHandler<OperationEventArgs> StorageLoaded;
        public event EventHandler<OperationEventArgs> StorageLoading;
        public event EventHandler<OperationEventArgs> StorageRemoved;
        public event EventHandler<OperationEventArgs> StorageUnloaded;
        public event EventHandler<OperationEventArgs> StorageUnloading;
#pragma warning restore 67
        public DataStorage AttachStorage(string name, string description, string path, string password) { throw new NotSupportedException(); }
        public bool ChangeDefaultElement(IElement oldDefault, IElement newDefault) { return false; }
        public IElement GetDefaultElement(IElement element) { throw new NotSupportedException(); }
        public IElement GetNextDefaultElement(IElement element) { throw new NotSupportedException(); }
        public void Clear() { }
        public bool Contains(IElement element) { return false; }
        public IElement Copy(IDatabaseElement element, IElement newParent) { throw new NotSupportedException(); }
        public DataStorage CreateStorage(string name, string description, string path, string password) { throw new NotSupportedException(); }
        public DataStorage CreateStorageDB(DataStorage storage) { throw new NotSupportedException(); }
        public void Delete(IElement element, bool removeFromDisk = true) { }
        public void DeleteStorage(DataStorage storage) { }
        public IElement FindByPath(string path) { return null; }
        public string GetFullPath(IElement element) { return null; }
        public void Insert(IDatabaseElement element, IElement parent) { }
        public void LoadStorage(DataStorage storage) { }
        public void LoginStorage(DataStorage storage, ACUser acuser) { }
        public IElement Move(IDatabaseElement element, IElement newParent) { throw new NotSupportedException(); }
        public void RaiseUpdateEvent(IElement element) { }
        public void RemoveStorage(DataStorage storage) { }
        public void UnloadStorage(DataStorage storage) { }
        public bool RenameStorage(DataStorage storage, string newLabel) { return false; }
        public void Update(IElement elementShadow, IElement element) { }
        public void UpdateAsync(IElement elementShadow, IElement element) { }
    }
}
