/*
 * Builds the start page's recent-systems list by reloading the MRU store and placing one grid row
 * per header or entry control. Entries are grouped as opened, pinned, today, yesterday, this week
 * and older, and each entry appears in only one group. Callers set the loaded path through
 * RefreshList(string), which rebuilds the list on the dispatcher thread. Entry clicks and delete
 * requests are passed on to this control's own events. Pin toggles and list removals are written
 * straight to the MRU store.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Melrovex.Globalization;
using Studio.Data.Facade;

namespace Studio.Forms.StartPage
{
    /// <summary>
    /// Interaction logic for RecentSystemsListControlWPF.xaml
    /// </summary>
    public partial class RecentSystemsListControlWPF
    {
        /// <summary>
        /// Starts empty so that no entry counts as opened until RefreshList supplies a path.
        /// </summary>
        private string mLoadedSystemPath;
        internal event EventHandler<string> SystemClicked;
        internal event EventHandler<string> DeleteSystemClicked;

        public RecentSystemsListControlWPF()
        {
            this.InitializeComponent();
            mLoadedSystemPath = string.Empty;
        }

        #region private methods
        
        internal void RefreshList(string loadedSystemPath)
        {
            mLoadedSystemPath = loadedSystemPath;
            // Invoke runs the rebuild on the UI thread and waits for it to finish, because the
            // grid may only be changed there.
            this.Dispatcher.Invoke(new Action(() => RefreshList()));
        }

        private void RefreshList()
        {
            this.TitleLabel.Content = LanguageResources.GetString("RecentSystems");

            // Children and rows are both cleared so that the row indices assigned below start
            // again at zero.
            this.ContentTable.Children.Clear();
            this.ContentTable.RowDefinitions.Clear();
            MRUSystems.Instance.Load();
            var controls = this.GetRecentSystemsControls(MRUSystems.Instance.Collection);
            foreach (var control in controls)
            {
                this.ContentTable.RowDefinitions.Add(new RowDefinition());
                this.ContentTable.Children.Add(control);
                // Each control goes into the row just added, so headers and entries stack in the
                // order the groups produced them.
                Grid.SetRow(control, this.ContentTable.RowDefinitions.Count - 1);
            }
        }

        private List<Control> GetRecentSystemsControls(MRUData[] mruDataTable)
        {
            var controls = new List<Control>();
            try
            {
                // Matches paths ignoring case, so "C:\A.sys" and "c:\a.sys" both mark an entry as
                // opened.
                var openedSystems = mruDataTable.Where(s => s.Path.Equals(this.mLoadedSystemPath, StringComparison.InvariantCultureIgnoreCase));
                controls.AddRange(this.GetSystemControlsGroup(LanguageResources.GetString("Opened"), mruDataTable.Where(s => s.Path.Equals(this.mLoadedSystemPath, StringComparison.InvariantCultureIgnoreCase))));
                // Contains checks against elements of the same array, so opened entries are never
                // shown again as pinned.
                var pinnedSystems = mruDataTable.Where(s => s.Pinned && !openedSystems.Contains(s));
                controls.AddRange(this.GetSystemControlsGroup(LanguageResources.GetString("Pinned"), pinnedSystems));
                // The date groups exclude opened and pinned entries. Dates later than today also
                // fall into Today.
                controls.AddRange(this.GetSystemControlsGroup(LanguageResources.GetString("Today"), mruDataTable.Where(s => s.Date >= DateTime.Today && !openedSystems.Contains(s) && !pinnedSystems.Contains(s))));
                controls.AddRange(this.GetSystemControlsGroup(LanguageResources.GetString("Yesterday"), mruDataTable.Where(s => s.Date >= DateTime.Today.AddDays(-1) && s.Date < DateTime.Today && !openedSystems.Contains(s) && !pinnedSystems.Contains(s))));
                // For today D, an entry dated D-7 at midnight lands here, because it is at least
                // D-7 and before D-1; anything earlier goes to Older.
                controls.AddRange(this.GetSystemControlsGroup(LanguageResources.GetString("ThisWeek"), mruDataTable.Where(s => s.Date >= DateTime.Today.AddDays(-7) && s.Date < DateTime.Today.AddDays(-1) && !openedSystems.Contains(s) && !pinnedSystems.Contains(s))));
                controls.AddRange(this.GetSystemControlsGroup(LanguageResources.GetString("Older"), mruDataTable.Where(s => s.Date < DateTime.Today.AddDays(-7) && !openedSystems.Contains(s) && !pinnedSystems.Contains(s))));
            }
            catch (Exception)
            {
            }

            return controls;
        }


        private IEnumerable<Control> GetSystemControlsGroup(string label, IEnumerable<MRUData> systems)
        {
            var controls = new List<Control>();
            // An empty group returns no controls, so its header label is never shown.
            if (systems.Count() <= 0)
                return controls;

            var group = new Label { Content = label, FontFamily = new System.Windows.Media.FontFamily("Tahoma"), FontSize = 14, Margin = new Thickness(0, 8, 0, 0) };
            controls.Add(group);

            foreach (var system in systems)
            {
                // The tooltip always lists the creation and last-access dates; a comment line is
                // added only when one exists.
                var tooltip = string.Format("{0}: {1}", LanguageResources.GetString("CreationDate"), system.CreationDate);
                tooltip += string.Format("{0}{1}: {2}", Environment.NewLine, LanguageResources.GetString("LastAccessDate"), system.Date);
                if (!string.IsNullOrEmpty(system.Comment))
                    tooltip += string.Format("{0}{1}: {2}", Environment.NewLine, LanguageResources.GetString("Comment"), system.Comment);

                bool isOpened = this.mLoadedSystemPath.Equals(system.Path, StringComparison.CurrentCultureIgnoreCase);
                var systemControl = new RecentSystemControlWPF(system.SystemName, system.Path, tooltip, system.Pinned, isOpened);
                systemControl.Clicked += this.OnSystemControlClicked;
                systemControl.RecentDelete += this.OnSystemRecentDelete;
                systemControl.RecentPin += this.OnSystemRecentPin;
                systemControl.RecentRemoveFromList += this.OnSystemRecentRemoveFromList;
                controls.Add(systemControl);
            }

            return controls;
        }

        private void OnSystemControlClicked(object sender, string e)
        {
            // Copying the delegate to a local first means a handler removed between the check and
            // the call cannot cause a null invocation.
            var handler = this.SystemClicked;
            if (handler != null)
                handler(sender, e);
        }

        private void OnSystemRecentDelete(object sender, string e)
        {
            var handler = this.DeleteSystemClicked;
            if (handler != null)
                handler(sender, e);
        }

        private void OnSystemRecentRemoveFromList(object sender, string e)
        {
            try
            {
                // Only the store changes here; the displayed rows stay until the next RefreshList.
                MRUSystems.Instance.Remove(e);
            }
            catch (Exception)
            {
            }
        }

        private void OnSystemRecentPin(object sender, string e)
        {
            try
            {
                if (!(sender is RecentSystemControlWPF)) return;

                var systemData = MRUSystems.Instance.Search(e);
                // Toggles the stored flag. Any exception while searching or updating is ignored.
                systemData.Pinned = !systemData.Pinned;
                MRUSystems.Instance.Update(systemData);
            }
            catch (Exception)
            {
            }
        }

        #endregion
    }
}
