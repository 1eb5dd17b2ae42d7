using System;

namespace Studio.Data.Driver;


#nullable disable
/// <summary>
/// Holds an error list filled from one of the sources in ErrorListSource; subclasses set it up and
/// fill it.
/// </summary>
public abstract class AErrorListWrapper : IErrorListWrapper, IDisposable
{
  protected AErrorList m_ErrorsList;
  protected AErrorListWrapper.ErrorListSource mErrorListSource;

  public abstract void InitErrorList();

  public abstract void FillErrorList();

  /// <summary>
  /// Recreates an empty list on demand, so reading Errors after Dispose gives an empty list rather
  /// than null.
  /// </summary>
  public virtual AErrorList Errors
  {
    get
    {
      if (this.m_ErrorsList == null)
        this.m_ErrorsList = new AErrorList();
      return this.m_ErrorsList;
    }
  }

  protected AErrorListWrapper(AErrorListWrapper.ErrorListSource eSource)
  {
    this.mErrorListSource = eSource;
    this.m_ErrorsList = new AErrorList();
  }

  private void ReleaseErrorList()
  {
    if (this.m_ErrorsList == null)
      return;
    (this.m_ErrorsList as IDisposable)?.Dispose();
    this.m_ErrorsList = (AErrorList) null;
  }

  protected virtual void Dispose(bool disposing)
  {
    if (disposing)
      this.ReleaseErrorList();
  }

  public void Dispose()
  {
    this.Dispose(true);
    GC.SuppressFinalize((object) this);
  }

  public enum ErrorListSource
  {
    ErrorListFromBridge,
    ErrorListFromBridgeFileLog,
    ErrorListFromFile,
    ErrorListFromDnp3,
    ErrorListFromStudio,
    // The sources the facade's workers name: events, extracted settings, IEC 61850 bank extraction, the connection test
    ErrorListServices,
    ExtractedSettingsFile,
    Iec61850,
    Download,
    // The extended platform's restart worker
    RestartDevice,
    // The IEC 61850 verify workers' list of the file conversion
    Conversion,
    // The IEC 103 device-view workers' list of the interface driver, and the customized bay upload's list
    InterfaceDriver,
    Uploaded,
    // The SCL export workers' name for the IEC 61850 list
    IEC61850_5 = Iec61850,
    // The disturbance records worker's name for the list of the device's bridge
    FromCID = ErrorListFromBridge,
    // The device communication's list is the bridge's; the facade's own list is Studio's
    Communication = ErrorListFromBridge,
    Datafacade = ErrorListFromStudio,
    // The IEC 103 data models worker's name for the list of the IEC 103 bridge
    iec103_error_types = ErrorListFromBridge,
    // The settings file worker's name for the device's list, which is the bridge's
    mcErrorListDevice = ErrorListFromBridge,
    // The readout's name for the list of the file library
    CFGLib = ErrorListFromFile,
  }
}
