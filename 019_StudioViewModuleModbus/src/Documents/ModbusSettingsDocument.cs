using LoggerUtils = Studio.Logger.EventLogger;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Modbus;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document.Editors;
using Studio.View.Module.Document.SettingsDocumentWorkers.Validators;
using Studio.View.Module.Documents.SettingsDocumentFormatters;
using System.IO;
using Studio.View.Module.Document;
using Studio.Data.Driver;
using Studio.View.Module.Document.Dialogs;
using Studio.View.Module.Modbus.Dialogs;

namespace Studio.View.Module.Modbus.Documents
{
  /// <summary>
  /// Defines the settings document for Modbus.
  /// </summary>
  public class ModbusSettingsDocument : SettingsDocument, IInternalEditorWithLanguage, IInternalEditor
  {
    #region Constructors

    /// <summary>
    /// Initializes a new instance of the <see cref="ModbusSettingsDocument"/> class.
    /// </summary> 
    public ModbusSettingsDocument() : base(new Settings.Factory.ModbusSettingsDocumentFactory())
    {
      // Created before InitializeComponent and kept for the document's lifetime as a field; it is
      // not added to mComponents, so disposing the container does not release it.
      mCourierFont = new Font("Courier New", 8f, FontStyle.Regular);
      InitializeComponent();

      // Upper bound on comment length for this document type; the base class enforces it when
      // comments are edited.
      MaxCommentLength = 446;

      // Records the open time after component setup, so the timer measures from a fully
      // constructed document.
      this.Timer.SaveCurrentTime(SettingsDocumentTimer.EventType.Open);
    }

    #endregion

    #region Overrides

    /// <summary>
    /// Set the file proxy.
    /// </summary>
    /// <param name="proxy">File proxy.</param>
    protected override void OnSetFileProxy(IFileProxy proxy)
    {
      base.OnSetFileProxy(proxy);
    }

    /// <summary>
    /// Releases the unmanaged resources used by the <see cref="ModbusSettingsDocument" />
    /// and optionally releases the managed resources.
    /// </summary>
    /// <param name="disposing">
    /// <b>true</b> to release both managed and unmanaged resources;
    /// <b>false</b> to release only unmanaged resources.
    /// </param>
    protected override void Dispose(bool disposing)
    {
      // Any exception from disposing the designer container is swallowed so that base disposal
      // still runs in the finally block.
      try
      {
        if (disposing && (mComponents != null))
        {
          mComponents.Dispose();
        }
      }
      catch (Exception)
      {
      }
      finally
      {
        // Base disposal is also guarded, so Dispose never throws out of this document even when
        // teardown of the base fails.
        try
        {
          base.Dispose(disposing);
        }
        catch (Exception)
        {
        }
      }
    }

    #endregion

    #region Private methods

    private void InitializeComponent()
    {
      this.mComponents = new System.ComponentModel.Container();
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Text = "ModbusSettingsDocument";
    }

    /// <summary>
    /// Explicit interface implementations forward to the document's own properties, so callers
    /// holding only the interface see the same state.
    /// </summary>
    string IInternalEditorWithLanguage.Language
    {
      get
      {
        return this.Language;
      }
      set
      {
        this.Language = value;
      }
    }

    string IInternalEditorWithLanguage.DataModel
    {
      get
      {
        return this.DataModel;
      }
      set
      {
        this.DataModel = value;
      }
    }

    IFileProxy IInternalEditor.FileProxy
    {
      get
      {
        return this.FileProxy;
      }
      set
      {
        this.FileProxy = value;
      }
    }

    void IInternalEditor.Show(WinFormsUI.Docking.DockPanel panel)
    {
      this.Show(panel);
    }
  #endregion
    #region Fields

    /// <summary>
    /// The courieer font.
    /// </summary>
    private Font mCourierFont;

    /// <summary>
    /// The components.
    /// </summary>
    private IContainer mComponents;

    #endregion
  }
}
