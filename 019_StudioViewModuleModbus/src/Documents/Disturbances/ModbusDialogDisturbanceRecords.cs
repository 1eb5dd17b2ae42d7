using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade.Workers;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document.Disturbances;

namespace Studio.View.Module.Modbus.Documents.Disturbances
{
  public class ModbusDialogDisturbanceRecords : DialogDisturbanceRecords
  {
    #region Fields

    /// <summary>
    /// Designer <see cref="IContainer"/>.
    /// </summary>
    private IContainer components;

    #endregion

    #region Constructors

    /// <summary>
    /// Initializes a new instance of <see cref="ModbusDialogDisturbanceRecords"/> class.
    /// </summary>
    /// <param name="device">The device.</param>
    /// <param name="extract">The extract.</param>
    /// <param name="worker">The worker.</param>
    public ModbusDialogDisturbanceRecords(DataDevice device, bool extract, ExtractDRWorker worker)
      : this(device, extract, worker, false)
    {
    }

    /// <summary>
    /// Initializes a new instance of <see cref="ModbusDialogDisturbanceRecords"/> class.
    /// </summary>
    /// <param name="device">The device.</param>
    /// <param name="extract">The extract.</param>
    /// <param name="worker">The worker.</param>
    /// <param name="extractButtonVisibleOrEnabled">if set to <c>true</c> [extract button visible or enabled].</param>
    public ModbusDialogDisturbanceRecords(DataDevice device, bool extract, ExtractDRWorker worker, bool extractButtonVisibleOrEnabled)
      : this(device, extract, worker, extractButtonVisibleOrEnabled, true)
    { }

    /// <summary>
    /// Initializes a new instance of the <see cref="ModbusDialogDisturbanceRecords"/> class.
    /// </summary>
    /// <param name="device">The device.</param>
    /// <param name="extract">The extract.</param>
    /// <param name="worker">The worker.</param>
    /// <param name="extractButtonVisibleOrEnabled">if set to <c>true</c> [extract button visible or enabled].</param>
    /// <param name="saveButtonVisibleOrEnabled">if set to <c>true</c> [save button visible or enabled].</param>
    public ModbusDialogDisturbanceRecords(DataDevice device, bool extract, ExtractDRWorker worker, bool extractButtonVisibleOrEnabled,
      bool saveButtonVisibleOrEnabled)
      : base(device, extract, worker, extractButtonVisibleOrEnabled, saveButtonVisibleOrEnabled, false)
    { }
    #endregion

    #region Protected/private methods

    /// <summary>
    /// Extract button get visible or enabled condition.
    /// </summary>
    /// <param name="enabled">if set to <c>true</c> [enabled].</param>
    /// <returns>Returns true if Extract button has to be visible or enabled.</returns>
    protected override bool ExtractButton_GetVisibleOrEnabledCondition(bool enabled)
    {
      // Extract is offered only when enabled, data is loaded, something is selected and the dialog
      // was opened for extraction.
      return enabled && HasData && HasSelection && Extract;
    }

    /// <summary>
    /// Save button get visible or enabled condition.
    /// </summary>
    /// <param name="enabled">if set to <c>true</c> [enabled].</param>
    /// <returns>Returns False.</returns>
    protected override bool SaveButton_GetVisibleOrEnabledCondition(bool enabled)
    {
      // Saving is never offered from this dialog, whatever the constructor flags say.
      return (false);
    }
    #endregion

    #region Localization

    /// <summary>
    /// Change the language.
    /// </summary>
    /// <param name="rm">The <see cref="IResourceManager"/> object.</param>
    public override void ChangeLanguage(IResourceManager rm)
    {
      base.ChangeLanguage(rm);
    }
    #endregion

    #region Overridden methods

    /// <summary>
    /// Releases the unmanaged resources used by the <see cref="ModbusDialogDisturbanceRecords"/>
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
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ModbusDialogDisturbanceRecords));
      this.SuspendLayout();
      // 
      // ModbusDialogDisturbanceRecords
      // 
      this.Name = "ModbusDialogDisturbanceRecords";
      this.ResumeLayout(false);
      this.PerformLayout();

    }
    #endregion
  }
}
