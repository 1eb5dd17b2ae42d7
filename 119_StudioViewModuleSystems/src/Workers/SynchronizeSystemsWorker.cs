using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.View.Module.Systems.Managers.Compare;

namespace Studio.View.Module.Systems.Workers
{
    /// <summary>
    /// Copies the chosen differences, and those below them, from the compared system into the main
    /// system: an element the main system lacks is copied in with its files, a differing file
    /// replaces the main one, and any other differing element takes the compared name and
    /// comparable properties.
    /// </summary>
    public class SynchronizeSystemsWorker : BackgroundOperation
    {
        private readonly List<CompareEntry> mEntries;
        private readonly StorageManager mMainSystem;
        private readonly HashSet<CompareEntry> mDone = new HashSet<CompareEntry>();

        public SynchronizeSystemsWorker(List<CompareEntry> entries, StorageManager mainSystem)
        {
            mEntries = entries;
            mMainSystem = mainSystem;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Succeeded = false;

            try
            {
                foreach (CompareEntry entry in mEntries)
                {
                    if (Canceled) return;
                    Synchronize(entry);
                }

                Succeeded = true;
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Error"), ex.Message));
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
            }
        }

        /// <summary>
        /// Takes over the difference of the entry and those below it ("copy all" hands on the
        /// root entry only). An element copied in brings the elements below it along.
        /// </summary>
        private void Synchronize(CompareEntry entry)
        {
            if (Canceled || !mDone.Add(entry)) return;

            // An entry whose parent is missing too comes along with that parent.
            if (entry.Status == CompareStatus.MainMissing && entry.Parent != null && !(entry.Parent.MainElement is EmptyElement))
            {
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Synchronizing"), entry.ComparedElement.FullName));
                mMainSystem.CopyElement(entry.ComparedElement, entry.Parent.MainElement, true);
                return;
            }
            if (entry.Status == CompareStatus.Diff && entry.MainElement is DataFile)
            {
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Synchronizing"), entry.ComparedElement.FullName));
                IElement parent = entry.MainElement.Parent;
                mMainSystem.DeleteElement(entry.MainElement);
                mMainSystem.CopyElement(entry.ComparedElement, parent, true);
                return;
            }
            if (entry.Status == CompareStatus.Diff)
            {
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Synchronizing"), entry.ComparedElement.FullName));
                IElement shadow = entry.MainElement.Clone() as IElement;
                entry.MainElement.Name = entry.ComparedElement.Name;
                foreach (PropertyInfo property in entry.MainElement.GetType().GetProperties())
                {
                    if (property.CanRead && property.CanWrite && property.IsDefined(typeof(ComparableAttribute), false))
                    {
                        property.SetValue(entry.MainElement, property.GetValue(entry.ComparedElement, null), null);
                    }
                }
                mMainSystem.UpdateElement(shadow, entry.MainElement);
            }
            foreach (CompareEntry child in entry.Children)
            {
                Synchronize(child);
            }
        }
    }
}
