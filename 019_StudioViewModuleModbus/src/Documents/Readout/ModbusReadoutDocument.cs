using System.ComponentModel;
using System.Windows.Forms;
using Melrovex.Common;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Modbus;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document;
using Studio.View.Module.Document.ReadoutDocument;
using System.IO;
using System;
using Studio.Data.Model;

namespace Studio.View.Module.Modbus.Documents.Readout
{
  /// <summary>
  /// Modbus readout document.
  /// </summary>
  public class ModbusReadoutDocument : DocumentReadout
  {
    #region Constructors
    private IContainer components = null;

    /// <summary>
    /// Initializes a new instance of <see cref="ModbusReadoutDocument"/> class.
    /// </summary>
    public ModbusReadoutDocument()
    {
      // The readout connects to the device both on the first load and on each cyclic read.
      Presenter.EstablishConnectionOnLoadData = true;
      Presenter.EstablishConnectionOnCyclicRead = true;
      this.HideGroupColumn = true;
      this.InitializeComponent();
    }

    #endregion

    #region Overridable methods

    /// <summary>
    /// Called after the <see cref="SetFileProxy"/> method gets called,
    /// and the proxy is not <b>NULL</b>.
    /// </summary>
    /// <param name="proxy">The proxy.</param>
    protected override void OnSetFileProxy(IFileProxy proxy)
    {
      if (proxy == null)
      {
        return;
      }

      // Read but not used afterwards; the cast requires the proxy to implement IProtocolType.
      int protocolType = (proxy as IProtocolType).ProtocolType;

      DataDevice parentDevice = proxy.TypedData.GetFirstParentByType<DataDevice>();
      if (parentDevice != null)
      {
        // The wrapper is replaced only when the file sits under a device, which supplies language,
        // model and type. Otherwise any earlier wrapper is kept.
        this.Presenter.ReadoutFileWrapper = new AModbusReadoutFile();
        this.Presenter.ReadoutFileWrapper.FilePath = Path.GetDirectoryName(proxy.Path);
        this.Presenter.ReadoutFileWrapper.FileName = Path.GetFileName(proxy.Path);
        this.Presenter.ReadoutFileWrapper.Language = parentDevice.Language;
        this.Presenter.ReadoutFileWrapper.Model = parentDevice.Model;
        // -1 leaves the model unresolved by numeric id; the model name above is used instead.
        this.Presenter.ReadoutFileWrapper.ModelID = -1;
        this.Presenter.ReadoutFileWrapper.Type = parentDevice.Type;
      }

      base.OnSetFileProxy(proxy);
    }

    /// <summary>
    /// The address shown is the column index as four uppercase hex digits, so column 255 is shown
    /// as "00FF"; the row is ignored.
    /// </summary>
    protected override string OnGetAddressStr(int column, int row)
    {
      return string.Format("{0:X4}", column);
    }

    /// <summary>
    /// Releases the unmanaged resources used by the <see cref="ModbusReadoutDocument"/>
    /// and optionally releases the managed resources.
    /// </summary>
    /// <param name="disposing">
    /// <b>true</b> to release both managed and unmanaged resources;
    /// <b>false</b> to release only unmanaged resources.
    /// </param>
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
            this.Text = "ModbusReadoutDocument";
        }
    #endregion
  }
}
