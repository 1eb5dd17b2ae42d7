/*
 * Builds the settings document toolbar. The constructor creates every button through the
 * Initialize helpers, wires each click, check or key event to a method on the
 * SettingsDocumentToolbarEvents object passed in, then adds the items to the strip in a fixed
 * left-to-right order. The toolbar holds no document state; callers steer it through the setter
 * properties and by enabling the buttons it exposes, such as Save and the two paste entries.
 * ChangeLanguage relabels every item from a resource manager, using each filter's Name as the key
 * for that filter's menu entry.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Common;
using Studio.View.Module.Document.Properties;
using AG = Melrovex.Globalization;
using Studio.View.Module.Document.SettingsDocumentControlEvents;
using Studio.View.Controls;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;

namespace Studio.View.Module.Document.SettingsDocumentToolbars
{
   public class SettingsDocumentToolbar : ToolStrip
   {
      public SettingsDocumentTreeListView TreeListView
      {
         get { return mTreeListView; }
         set { mTreeListView = value; }
      }
      private ToolStripButton mTSBDebugRefreshView;
      private ToolStripDropDownButton mTSDDBFiltersMenu;
      private ToolStripButton mTSBShowFileComments;
      private ToolStripSeparator mTSSSeparator1;
      private ToolStripButton mTSBSave;
      private ToolStripButton mTSBSaveAs;
      private ToolStripSeparator mTSSSeparator2;
      private ToolStripDropDownButton mTSDDBCopyMenu;
      private ToolStripButton mTSBCopy;
      private ToolStripButton mTSBCopyNested;
      private ToolStripButton mTSBCopySubSet;
      private ToolStripDropDownButton mTSDDBPasteMenu;
      private ToolStripButton mTSBPasteSingle;
      private ToolStripButton mTSBPasteMultiple;
      private ToolStripSeparator mTSSDesignVersionSeparator;
      private ToolStripButton mTSBDesignVersion;
      private ToolStripSeparator mTSSSearchSeparator;
      private ToolStripLabel mTSLSearchLabel;
      private ToolStripTextBox mTSTBSearchBox;
      private ToolStripButton mTSBShowPSL;

      private SettingsDocumentTreeListView mTreeListView;
      /// <summary>
      /// Swaps the plain Copy button for the Copy drop-down. True shows the menu holding nested
      /// copy and subset copy, and false shows the single button; both are in Items, so one of them
      /// is available at a time once this is set.
      /// </summary>
      public bool CopySubSetVisible
      {
         set
         {
            mTSDDBCopyMenu.Available = value;
            mTSBCopy.Available = !value;
         }
      }
      /// <summary>
      /// Shows or hides the design version button together with its separator, so no stray
      /// separator remains; both start unavailable.
      /// </summary>
      public bool DesignVersionVisible
      {
         set 
         {
            mTSSDesignVersionSeparator.Available = value;
            mTSBDesignVersion.Available = value;
         }
      }
      public bool DesignVersionEnabled
      {
         set { mTSBDesignVersion.Enabled = value; }
      }
      public ToolStripButton TSBSave
      {
         get { return mTSBSave; }
      }
      public ToolStripButton TSBShowHeader
      {
         get { return mTSBShowFileComments; }
      }

      public ToolStripTextBox TSTBoxSearch
      {
         get { return mTSTBSearchBox; }
      }

      public ToolStripButton TSBShowPSL
      {
         get { return mTSBShowPSL; }
      }
      /// <summary>
      /// Enables the plain and nested Copy buttons together, so whichever one is showing behaves
      /// the same.
      /// </summary>
      public void SetCopyEnabled(bool isEnabled)
      {
         mTSBCopy.Enabled = isEnabled;
         mTSBCopyNested.Enabled = isEnabled;
      }
      public ToolStripButton TSBPasteSingle
      {
         get { return mTSBPasteSingle; }
      }
      public ToolStripButton TSBPasteMultiple
      {
         get { return mTSBPasteMultiple; }
      }      

      /// <summary>
      /// The items are created first and then added with one AddRange; the array order is the
      /// on-screen order, and every field is null until InitializeButtons runs. Layout is suspended
      /// during setup and performed once at the end.
      /// </summary>
      public SettingsDocumentToolbar(SettingsDocumentToolbarEvents eventsSource, FiltersCollection filters)
      {
         SuspendLayout();
         InitializeButtons(eventsSource, filters);
         Items.AddRange(new ToolStripItem[] 
         {
            mTSBDebugRefreshView,
            mTSDDBFiltersMenu,
            mTSBShowFileComments,
            mTSSSeparator1,
            mTSBSave,
            mTSBSaveAs,
            mTSSSeparator2,
            mTSBCopy,
            mTSDDBCopyMenu,
            mTSDDBPasteMenu,
            mTSSDesignVersionSeparator,
            mTSBDesignVersion,
            mTSSSearchSeparator,
            mTSLSearchLabel,
            mTSTBSearchBox,
            mTSBShowPSL,
         });
         GripStyle = ToolStripGripStyle.Hidden;
         Location = new Point(0, 0);
         Size = new Size(899, 25);
         TabIndex = 3;
         Text = "Settings Commands";
         Renderer = new RoundLessToolStripRenderer();
         ResumeLayout(false);
         PerformLayout();
      }

      private void InitializeButtons(SettingsDocumentToolbarEvents eventsSource, FiltersCollection filters)
      {
         // The filter, paste, copy and search helpers run first and the remaining buttons are
         // built inline below; all of them must exist before the constructor's AddRange.
         InitializeFiltersMenu(eventsSource, filters);
         InitializePasteEelements(eventsSource);
         InitializeCopyElements(eventsSource);
         InitializeSearchElements(eventsSource);

         mTSBShowFileComments = new ToolStripButton
         {
            CheckOnClick = true,
            Image = Resources.DocumentEdit,
            ImageTransparentColor = Color.Black,
            Size = new Size(111, 22),
            Text = "File comments",
            ToolTipText = "Show or hide the file comments",
         };
         // Fires on every check change, so the header visibility handler runs for both show and
         // hide.
         mTSBShowFileComments.CheckStateChanged += new EventHandler(eventsSource.OnHeaderVisibilityChange);
         mTSBDebugRefreshView = new ToolStripButton
         {
            DisplayStyle = ToolStripItemDisplayStyle.Image,
            Image = Resources.RefreshDocViewHS,
            ImageTransparentColor = Color.Magenta,
            Size = new Size(23, 22),
            Text = "Refresh (DEBUG)",
         };
         // Wired to OnRefresh but hidden from the start.
         mTSBDebugRefreshView.Click += new EventHandler(eventsSource.OnRefresh);
         mTSBDebugRefreshView.Visible = false;
         mTSSSeparator1 = new ToolStripSeparator 
         {
            Size = new Size(6, 25),
         };
         mTSBSave = new ToolStripButton
         {
            Image = Resources.SaveAllHS,
            ImageTransparentColor = Color.Black,
            Size = new Size(56, 22),
            Text = "Save",
         };
         mTSBSave.Click += new EventHandler(eventsSource.OnSave);
         mTSBSaveAs = new ToolStripButton
         {
            Image = Resources.saveHS,
            ImageTransparentColor = Color.Magenta,
            Size = new Size(74, 22),
            Text = "Save As",
         };
         mTSBSaveAs.Click += new EventHandler(eventsSource.OnSaveAs);
         mTSSSeparator2 = new ToolStripSeparator 
         {
            Size = new Size(6, 25),
         };

         // The separator and the button start unavailable and are revealed together through
         // DesignVersionVisible.
         mTSSDesignVersionSeparator = new ToolStripSeparator
         {
            Size = new Size(6, 25),
            Available = false,
         };
         mTSBDesignVersion = new ToolStripButton
         {
            Enabled = true,
            ImageTransparentColor = Color.Magenta,
            Size = new Size(80, 20),
            Text = "Design Version",
            Available = false,
         };
         mTSBDesignVersion.Click += eventsSource.OnDesignVersion;

         // Starts hidden with fixed English text; the label switches to the translated Hide or
         // Show text only after the first check change or ChangeLanguage call.
         mTSBShowPSL = new ToolStripButton
            {
                CheckOnClick = true,
                Size = new Size(111, 22),
                Text = "Show PSL",
                ToolTipText = "Show PSL",
                Visible = false,
            };
         // Two handlers are attached. ShowPSL runs before the relabeling lambda because handlers
         // run in subscription order, and the lambda reads the global LanguageResources rather
         // than the manager given to ChangeLanguage.
         mTSBShowPSL.CheckStateChanged += new EventHandler(eventsSource.ShowPSL);
         mTSBShowPSL.CheckStateChanged += (s, e) =>
            {
                if (mTSBShowPSL.Checked)
                {
                    mTSBShowPSL.Text = AG::LanguageResources.GetString("HidePSL");
                    mTSBShowPSL.ToolTipText = AG::LanguageResources.GetString("HidePSL");
                }
                else
                {
                    mTSBShowPSL.Text = AG::LanguageResources.GetString("ShowPSL");
                    mTSBShowPSL.ToolTipText = AG::LanguageResources.GetString("ShowPSL");
                }
            };
      }

      private void InitializeFiltersMenu(SettingsDocumentToolbarEvents eventsSource, FiltersCollection filters)
      {
         // Hidden until at least one configurable filter gives it an entry.
         mTSDDBFiltersMenu = new ToolStripDropDownButton
         {
            Image = Resources.Filter2HS,
            ImageTransparentColor = Color.Magenta,
            Size = new Size(65, 22),
            Text = "View",
            ToolTipText = "View filters",
            Visible = false,
         };
         // Only configurable filters get menu entries. Each entry starts checked to match the
         // filter's Enabled state and carries the filter in Tag, which the shared
         // OnFilterCheckedChanged handler and ChangeLanguage both read. With three filters of
         // which one is configurable, the menu gets one entry and becomes visible.
         foreach (IFilter filter in filters)
         {
            if (filter.Configurable)
            {
               ToolStripMenuItem menuItem = new ToolStripMenuItem(filter.Name);
               menuItem.CheckOnClick = true;
               menuItem.Checked = filter.Enabled;
               menuItem.Tag = filter;
               menuItem.CheckedChanged += new EventHandler(eventsSource.OnFilterCheckedChanged);
               mTSDDBFiltersMenu.DropDownItems.Add(menuItem);
            }
         }
         mTSDDBFiltersMenu.Visible = mTSDDBFiltersMenu.DropDownItems.Count > 0;
      }

      private void InitializePasteEelements(SettingsDocumentToolbarEvents eventsSource)
      {
         // Clicking the drop-down itself raises OnPasteDropDownClicked, separately from the two
         // entries inside it.
         mTSDDBPasteMenu = new ToolStripDropDownButton
         {
            Image = Resources.PasteHS,
            ImageTransparentColor = Color.Magenta,
            AutoSize = true,
            Text = "Paste",
            ToolTipText = "Paste",
         };
         // Both paste entries start disabled; the owner enables them through TSBPasteSingle and
         // TSBPasteMultiple.
         mTSBPasteSingle = new ToolStripButton
         {
            Image = Resources.PasteHS,
            ImageTransparentColor = Color.White,
            Size = new Size(150, 22),
            Text = "Paste value",
            Visible = true,
            Enabled = false,
         };
         mTSBPasteSingle.Click += new EventHandler(eventsSource.OnPaste);

         mTSBPasteMultiple = new ToolStripButton
         {
            Image = Resources.PasteHS,
            ImageTransparentColor = Color.White,
            Size = new Size(150, 22),
            Text = "Paste parameters by address",
            Visible = true,
            Enabled = false,
         };
         mTSBPasteMultiple.Click += new EventHandler(eventsSource.OnPasteByAddress);
         mTSDDBPasteMenu.Click += new EventHandler(eventsSource.OnPasteDropDownClicked);
         mTSDDBPasteMenu.DropDownItems.Add(mTSBPasteSingle);
         mTSDDBPasteMenu.DropDownItems.Add(mTSBPasteMultiple);
      }

      private void InitializeCopyElements(SettingsDocumentToolbarEvents eventsSource)
      {
         // Starts unavailable, so the plain Copy button shows until CopySubSetVisible is set to
         // true.
         mTSDDBCopyMenu = new ToolStripDropDownButton
         {
            Image = Resources.CopyHS,
            ImageTransparentColor = Color.Magenta,
            AutoSize = true,
            Text = "Copy",
            Available = false,
         };
         mTSBCopy = new ToolStripButton
         {
            Enabled = false,
            Image = Resources.CopyHS,
            ImageTransparentColor = Color.Magenta,
            Size = new Size(56, 22),
            Text = "Copy",
            ToolTipText = "Copy current entry details to clipboard",
         };
         mTSBCopy.Click += new EventHandler(eventsSource.OnCopy);
         // Same handler and text as mTSBCopy; the only difference is its Tag, which holds this
         // toolbar.
         mTSBCopyNested = new ToolStripButton
         {
            Enabled = false,
            Image = Resources.CopyHS,
            ImageTransparentColor = Color.Magenta,
            Size = new Size(56, 22),
            Text = "Copy",
            ToolTipText = "Copy current entry details to clipboard",
            Tag = this,
         };
         mTSBCopyNested.Click += new EventHandler(eventsSource.OnCopy);
         // Unlike the other copy buttons it starts enabled, and SetCopyEnabled never changes it.
         mTSBCopySubSet = new ToolStripButton
         {
            Enabled = true,
            Image = Resources.CopyHS,
            ImageTransparentColor = Color.Magenta,
            Size = new Size(163, 20),
            Text = "Copy Parameter Subset",
         };
         mTSBCopySubSet.Click += new EventHandler(eventsSource.OnCopySubSet);
         mTSDDBCopyMenu.DropDownItems.Add(mTSBCopyNested);
         mTSDDBCopyMenu.DropDownItems.Add(mTSBCopySubSet);
      }

      private void InitializeSearchElements(SettingsDocumentToolbarEvents eventsSource)
      {
         // Overflow Never keeps the search label, separator and box on the main strip when the
         // toolbar is too narrow.
         mTSTBSearchBox = new ToolStripTextBox
         {
            Overflow = ToolStripItemOverflow.Never,
            Size = new Size(100, 25),
            ToolTipText = "Search",
         };
         // KeyDown goes to OnSearchNext, KeyPress to OnSearchBoxKeyPress and every text change to
         // OnSearch, so a single keystroke raises key events and a text event.
         mTSTBSearchBox.KeyDown += new KeyEventHandler(eventsSource.OnSearchNext);
         mTSTBSearchBox.KeyPress += new KeyPressEventHandler(eventsSource.OnSearchBoxKeyPress);
         mTSTBSearchBox.TextChanged += new EventHandler(eventsSource.OnSearch);

         mTSLSearchLabel = new ToolStripLabel
         {
            Overflow = ToolStripItemOverflow.Never,
            Size = new Size(53, 22),
            Text = "Search:",
         };

         mTSSSearchSeparator = new ToolStripSeparator
         {
            Overflow = ToolStripItemOverflow.Never,
            Size = new Size(6, 25),
         };
      }

      /// <summary>
      /// Filter entries are looked up by each filter's Name, so every drop-down item must still
      /// hold an IFilter in Tag; this holds because only InitializeFiltersMenu adds items to that
      /// menu.
      /// </summary>
      public virtual void ChangeLanguage(AG::IResourceManager rm)
      {
         this.Text = rm.GetString("SettingsCommands");
         mTSDDBFiltersMenu.Text = rm.GetString("View");
         mTSDDBFiltersMenu.ToolTipText = rm.GetString("ViewFilters");
         foreach (ToolStripItem item in mTSDDBFiltersMenu.DropDownItems)
         {
            item.Text = rm.GetString((item.Tag as IFilter).Name);
         }
         mTSBShowFileComments.Text = rm.GetString("FileComments");
         mTSBShowFileComments.ToolTipText = rm.GetString("ShowOrHideFileComments");
         mTSBSave.Text = rm.GetString("Save");
         mTSBSave.ToolTipText = rm.GetString("SaveData");
         mTSBSaveAs.Text = rm.GetString("SaveAs");
         mTSBCopy.Text = rm.GetString("Copy");
         mTSBCopy.ToolTipText = rm.GetString("CopyTheSelectionToTheClipboard");
         mTSBCopyNested.Text = rm.GetString("Copy");
         mTSBCopyNested.ToolTipText = rm.GetString("CopyTheSelectionToTheClipboard");
         mTSBCopySubSet.Text = rm.GetString("CopyParameterSubset");
         mTSDDBCopyMenu.Text = rm.GetString("Copy");
         mTSDDBPasteMenu.Text = rm.GetString("Paste");
         mTSDDBPasteMenu.ToolTipText = rm.GetString("Paste");
         mTSBPasteSingle.Text = rm.GetString("PasteValue");
         mTSBPasteMultiple.Text = rm.GetString("PasteParametersByAddress");
         mTSBDesignVersion.Text = rm.GetString("DesignVersion");
         mTSTBSearchBox.ToolTipText = rm.GetString("Search");
         mTSLSearchLabel.Text = rm.GetString("Search") + ":";
         // The PSL label follows the current check state, so after a language change it still
         // reads Hide while PSL is shown.
         if (mTSBShowPSL.Checked)
         {
             mTSBShowPSL.Text = rm.GetString("HidePSL");
             mTSBShowPSL.ToolTipText = rm.GetString("HidePSL");
         }
         else
         {
             mTSBShowPSL.Text = rm.GetString("ShowPSL");
             mTSBShowPSL.ToolTipText = rm.GetString("ShowPSL");
         }
      }
   }
}
