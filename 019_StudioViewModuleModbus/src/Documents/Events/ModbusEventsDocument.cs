/*
 * Shows a Modbus events file as a filterable tree. The document hands the loaded file to
 * ModbusEventTLVModel, which rebuilds one item per event on each root request. While doing so it
 * creates a ModbusEventsFilters entry for every distinct text after a header's last colon, and it
 * keeps only the events an enabled filter accepts. Each event's detail lines become child items,
 * with lines starting with "-" nested under the preceding top-level line. Opening through a proxy
 * installs an AModbusEventFile wrapper on the presenter.
 */
using System;
using System.Collections.Generic;
using Melrovex.TLV.Tree;
using Studio.Data.Driver.File.Modbus;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document;
using Studio.View.Module.Document.EventsDocument;
using Studio.Logger;
using Studio.Data.Driver.File;
using Studio.Data.Facade.FilesManagement;
using System.IO;
using Melrovex.Common;
using Studio.Settings;

namespace Studio.View.Module.Modbus.Documents.Events
{
  /// <summary>
  /// Implement the “Events” type document.
  /// </summary>
  public class ModbusEventsDocument : DocumentEvents, IInternalEditor
  {
    public ModbusEventsDocument()
    {
      InitializeComponent();
      // The model must exist before ShowData, which passes data to it only when it is non-null.
      this.TreeListModel = new ModbusEventTLVModel(this.Presenter);
    }

    public override void ShowData(EventsFile file, string description)
    {
      this.SetDescription(description);

      if (this.TreeListModel != null)
      {
        this.TreeListModel.Data = file;
      }

      // Filter buttons are initialized only after the file has been assigned to the model.
      this.InitializeFiltersButtons();
    }

    protected override void OnSetFileProxy(IFileProxy proxy)
    {
      base.OnSetFileProxy(proxy);

      var folder = proxy.Data.GetFirstParentByType<DataFileFolder>();

      // The wrapper gets the proxy path split into directory and file name, and it replaces any
      // wrapper already on the presenter.
      var settingsFile = new AModbusEventFile();

      settingsFile.FilePath = Path.GetDirectoryName(proxy.Path);
      settingsFile.FileName = Path.GetFileName(proxy.Path);

      this.Presenter.FileWrapper = settingsFile;
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }

      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Text = "EventsFileDocument";
    }

    IFileProxy IInternalEditor.FileProxy
    {
      get { return this.FileProxy; }
      set { this.FileProxy = value; }
    }

    void IInternalEditor.Show(WinFormsUI.Docking.DockPanel panel)
    {
      this.Show(panel);
    }

    void IInternalEditor.LoadData(IFileProxy proxy)
    {
      this.LoadData(proxy);
    }

    #region Fields

    /// <summary>
    /// Designer <see cref="IContainer"/>.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    #endregion
  }


  /// <summary>
  /// Implement the “Modbus Events Filters” filtrations.
  /// </summary>
  public class ModbusEventsFilters : ConfigurableFilter<AModbusEvent>
  {
    #region Data members

    /// <summary>
    /// The event part condition.
    /// </summary>
    private string mCondition;

    #endregion

    #region Constructors

    public ModbusEventsFilters(string name, string condition)
    {
      this.Name = name;
      this.mCondition = condition;
      // Enabled starts from what Tools.ReadEventFilter returns for this name, not from a fixed
      // default.
      Enabled = Tools.ReadEventFilter(name);
    }

    #endregion

    #region Overridden methods

    public override bool IsExclusive
    {
      get { return false; }
    }

    public override bool IsApplicable(AModbusEvent element)
    {
      // Uses a substring match on the whole header; a disabled filter or a null event never
      // matches.
      return Enabled && element != null && element.Header.Contains(this.mCondition);
    }

    #endregion
  }

  
  /// <summary>
  /// Implement methods to operate with Modbus events
  /// </summary>
  internal class ModbusEventTLVModel : TLVModel
  {
    #region Data members

    /// <summary>
    /// The list of events.
    /// </summary>
    private readonly List<BaseItem> mList = new List<BaseItem>();

    #endregion

    #region Constructors
    public ModbusEventTLVModel(DocumentEventsPresenter presenter) : base(presenter)
    {
      
    }
    #endregion
    #region Private/Protected methods

    /// <summary>
    /// Method for receiving of all events of events document.
    /// </summary>
    /// <returns>Result list of events.</returns>
    private System.Collections.IEnumerable GetEvents()
    {
      // The list is cleared and refilled on every root request, so items are recreated rather than
      // updated.
      this.mList.Clear();

      foreach (AModbusEvent ev in Data.EventsCollection)
      {
        ModbusEventItem itm;

        if (ev.Header != null)
        {
          int pos = ev.Header.LastIndexOf(":");
          // Text after the last colon is the event's category: "Trip: Active" yields "Active". A
          // new category gets its filter before the event is tested, so that filter already exists
          // when IsApplicable runs.
          if(pos >= 0)
          {
            string part = ev.Header.Substring(pos + 1).Trim();
            if (!this.Filters.Contains(part))
              Filters.Add(new ModbusEventsFilters(part, part));
          }
        }

        if (IsApplicable(ev))
        {
          itm = new ModbusEventItem(ev);
          ProcessEventDetails(ev, itm);
          this.mList.Add(itm);
        }
      }

      return this.mList;
    }

    /// <summary>
    /// Method for processing of event details.
    /// </summary>
    /// <param name="evt">A list of event details.</param>
    /// <param name="cei">Event item.</param>
    private void ProcessEventDetails(AModbusEvent evt, ModbusEventItem cei)
    {
      TextItem itm = null;
      
      foreach (string line in evt.LinesCollection)
      {
        // A line starting with "-" after trimming is a sub-entry. It becomes a child of the
        // current top-level item or, if there is none yet, a top-level item that later dash lines
        // nest under. Example: "Trip: Yes" then "- Phase: A" gives Trip=Yes with the child
        // Phase=A.
        if (line.Trim().StartsWith("-"))
        {
          string[] subParams = SplitLine(line.Trim(new char[] { ' ', '-' }));
          TextItem secondLevelItem = new TextItem(subParams[0], subParams[1]);
          if (itm != null)
          {
            itm.Childrens.Add(secondLevelItem);
            continue;
          }
          else
          {
            itm = secondLevelItem;
          }
        }
        else
        {
          string[] subParams = SplitLine(line.Trim());
          itm = new TextItem(subParams[0], subParams[1]);
        }

        if (itm != null)
        {
          // Top-level lines are added to the event here; nested dash lines skip this step through
          // continue.
          cei.Childrens.Add(itm);
        }
      }
    }

    /// <summary>
    /// Method for processing of event details splited lines.
    /// </summary>
    /// <param name="line">Value for splitting.</param>
    /// <returns>List sting as result value.</returns>
    private string[] SplitLine(string line)
    {
      try
      {
        // Name and value are split at the last colon. Without a colon, the first 50 characters,
        // trimmed of spaces and dots, become the name and the rest the value. A shorter line
        // throws, is logged, and yields an empty name with the whole line as the value.
        int pos = line.LastIndexOf(":");
        if (pos >= 0)
        {
          return new string[2] { line.Substring(0, pos).Trim(), line.Substring(pos + 1).Trim() };
        }
        else
        {
          return new string[2] { line.Substring(0, 50).Trim(new char[] { ' ', '.' }), line.Substring(50).Trim() };
        }
      }
      catch (Exception ex)
      {
        EventLogger.Instance.WriteException(ex);
      }
      return new string[] { string.Empty, line };
    }

    protected override System.Collections.IEnumerable OnGetChildren(TreePath treePath)
    {
      // Only the root path with loaded data calls GetEvents. Deeper paths return the children of
      // the last node, or null for a node that is not a BaseItem.
      if (treePath.FirstNode == null && Data != null)
      {
        return GetEvents();
      }

      BaseItem ei = treePath.LastNode as BaseItem;

      return (ei != null) ? ei.Childrens : null;
    }

    protected override bool OnIsLeaf(TreePath treePath)
    {
      BaseItem item = treePath.LastNode as BaseItem;
      // A node is a leaf only if it is a BaseItem with no children; other node types report false.
      return item != null && !(item.Childrens.Count > 0);
    }

    /// <summary>
    /// Method for checking of event item filtering.
    /// </summary>
    /// <param name="evt">Input item for checking</param>
    /// <returns>True - If event item is suitable else - false.</returns>
    private bool IsApplicable(AModbusEvent evt)
    {
      // With no filters yet, every event is shown. Otherwise at least one filter must accept the
      // event, and only enabled filters can accept.
      if (this.Filters.Count <= 0)
      {
        return true;
      }

      foreach (IFilter filter in Filters)
      {
        if (filter.IsApplicable(evt))
        {
          return true;
        }
      }

      return false;
    }
    #endregion
  }
}
