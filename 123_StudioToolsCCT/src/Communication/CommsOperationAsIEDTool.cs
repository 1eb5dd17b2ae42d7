/*
 * Moves a file to or from a connected IED over Courier, after a one-time initialisation.
 * Initialise settles the product type, creates a reference-counted Courier instance and reads the
 * device address. It then runs two overridable hooks for device info and the cyber cell, blocking
 * on a per-instance wait handle after each. Next it checks compatibility, falling back to password
 * entry when that fails. Execute only acts after a successful initialisation: it picks the
 * transfer direction from Operation and shows a modal transfer form whose result becomes
 * OperationResult, while Dispose releases the shared Courier instance.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using c32cs_net_wrapper;
using CommunicationsLib;
using Studio.Tools.CCT.Communication.Interface;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT.Communication
{
  /// <summary>
  /// For a Courier product with a valid address, Initialise calls Try_GetDeviceInfo and
  /// Try_CyberCell_Courier, whose base versions throw NotImplementedException, so a working
  /// instance needs a subclass that overrides both.
  /// </summary>
  internal class CommsOperationAsIEDTool : cCommand, IDisposable, ICommsOperationExtended
  {
    public enum eError
    {
      Ok = 0,
      CannotCreateCourierInstance = 1,
    }

    #region Protected Members

    /// <summary>
    /// Filled with the exception message when starting the Courier instance fails;
    /// Initialise_Courier then shows it as the body of a warning box.
    /// </summary>
    private string ErrorAdditionalMessage { get; set; }

    /// <summary>
    /// Initialise_Courier calls WaitOne on this handle once after each hook, so each hook has to
    /// lead to exactly one Set or initialisation blocks for good.
    /// </summary>
    protected System.Threading.EventWaitHandle WaitOnTransferResults
    {
      get
      {

        return mWaitOfIedTransfer;
      }
    }

    private Form m_OwnerForm;
    protected int m_UserNumber = 1;
    /// <summary>
    /// Passed to password entry only when m_CSP40Rejuvenation is true.
    /// </summary>
    protected List<string> m_UserList = new List<string>();
    /// <summary>
    /// Set from a valid device address in Initialise_Courier and used by the compatibility check
    /// and every transfer; stays 0 if the address is invalid.
    /// </summary>
    protected int m_IEDAddress;

    protected Dictionary<string, string> m_DeviceInfo = new Dictionary<string, string>();

    /// <summary>
    /// Chooses the cHandlePasswordEntry constructor that also takes m_UserList.
    /// </summary>
    protected bool m_CSP40Rejuvenation;
    protected int m_NumOfUsers;

    /// <summary>
    /// Track the product type.
    /// </summary>
    private cCommsOperation.PRODUCT_TYPE m_ProductType;

    /// <summary>
    /// Track whether initialiastion is OK or not.  No point running the 
    /// transfers unless it does initialise OK.
    /// </summary>
    protected bool m_InitOK;

    // Used in Dispose
    int m_SharedCount;
    #endregion // Protected Members

    #region Public Properties

    public cCommsOperation.eOperation Operation
    {
      get;
      set;
    }

    public string FilePath
    {
      get;
      set;
    }

    /// <summary>
    /// Initialise sets this to the initialisation result; Execute resets it to
    /// RESPONSE_SHOULD_NOT_RESPOND first, and it stays so when initialisation failed or Operation
    /// is neither DOWNLOAD nor UPLOAD.
    /// </summary>
    public eResponseCode OperationResult
    {
      get;
      protected set;
    }

    /// <summary>
    /// Starts as ShadowBuffer, so SubDomainValue is 0x01 until UploadBufferSource is changed.
    /// </summary>
    private cCommsOperation.eUploadBufferSource m_UploadSrcBuffer
        = cCommsOperation.eUploadBufferSource.ShadowBuffer;

    protected cCommsOperation.eUploadBufferSource UploadBufferSource
    {
      private get
      {
        return m_UploadSrcBuffer;
      }
      set
      {
        m_UploadSrcBuffer = value;
      }
    }

    /// <summary>
    /// Passed as the domain to frmTransfer for both transfer directions; subclasses may override
    /// it.
    /// </summary>
    public virtual int DomainValue
    {
      get { return 0x05; }
    }

    /// <summary>
    /// Maps the buffer source to the transfer subdomain: SettingsBuffer gives 0x00, ShadowBuffer
    /// gives 0x01 and any other value falls back to 0x00. CallTransferOperation passes it for
    /// downloads as well as uploads.
    /// </summary>
    public virtual int SubDomainValue
    {

      get
      {
        int returnValue = 0;

        switch (UploadBufferSource)
        {
          case cCommsOperation.eUploadBufferSource.SettingsBuffer:
            returnValue = 0x00;
            break;

          case cCommsOperation.eUploadBufferSource.ShadowBuffer:
            returnValue = 0x01;
            break;

          default:
            returnValue = 0x00;
            break;
        }

        return returnValue;
      }

      // Any assignment throws NotSupportedException; the subdomain changes only through
      // UploadBufferSource or an override.
      set
      {
        throw new NotSupportedException
            ("SubDomain setter is not supported by the CommsOperationAsIEDTool class.\n");
      }
    }

    /// <summary>
    /// True if device supports Cyber Security.
    /// </summary>
    public bool CyberCellExists { get; set; }

    /// <summary>
    /// Store the cyber cell version.
    /// </summary>
    public int CSVersion { get; set; }

    /// <summary>
    /// True if device is CS Ed3 without SAT.
    /// </summary>
    public bool IsCSEd3WithoutSAT { get; set; }
    #endregion // Public Properties

    #region Public Constructors
    /// <summary>
    /// Operation starts as DISCONNECT, so Execute does nothing until a caller sets DOWNLOAD or
    /// UPLOAD. CommSettings is not set here and must be assigned before Initialise.
    /// </summary>
    public CommsOperationAsIEDTool(Form OwnerForm,
        cCommsOperation.PRODUCT_TYPE ProductType)
    {
      m_OwnerForm = OwnerForm;
      m_ProductType = ProductType;
      CyberCellExists = false;
      CSVersion = 0;

      FilePath = string.Empty;
      Operation = cCommsOperation.eOperation.DISCONNECT;

      ErrorAdditionalMessage = string.Empty;
    }
    #endregion // Public Constructors

    #region Public Methods
    /// <summary>
    /// Get_IED_type returns NOT_DEFINED, so a type that starts as NOT_DEFINED stays so and reaches
    /// the throwing branch; only COURIER goes on. m_InitOK becomes true only for RESPONSE_OK, and
    /// Execute depends on it.
    /// </summary>
    public virtual bool Initialise()
    {
      eResponseCode returnValue = eResponseCode.RESPONSE_SHOULD_NOT_RESPOND;

      // We need to know what type of IED is connected with.
      if (m_ProductType == cCommsOperation.PRODUCT_TYPE.NOT_DEFINED)
      {
        m_ProductType = Get_IED_type();
      }

      if (m_ProductType == cCommsOperation.PRODUCT_TYPE.COURIER)
      {
        returnValue = Initialise_Courier();
      }
      else
      {
        throw new NotImplementedException
            (LanguageResources.GetString("IEDNotSupported"));
      }

      OperationResult = returnValue;
      m_InitOK = (returnValue == eResponseCode.RESPONSE_OK);
      return m_InitOK;
    }

    private eResponseCode Initialise_Courier()
    {
      eResponseCode returnValue = eResponseCode.RESPONSE_SHOULD_NOT_RESPOND;

      // Returning here leaves the Courier shared count untouched.
      if (CommSettings == null)
      {
        return eResponseCode.RESPONSE_BAD;
      }

      // The shared count is incremented even when creation fails, so a later Dispose still
      // balances it.
      eError errorCode = CreateC32CSInstance();
      if (errorCode != eError.Ok)
      {
        // error code is not OK.
        string strMessage = string.Empty;
        switch (errorCode)
        {
          case eError.CannotCreateCourierInstance:
            strMessage = ErrorAdditionalMessage;
            break;

          default:
            break;
        }

        MessageBox.Show(strMessage, LanguageResources.GetString("CannotCreateCourierInstance"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
        return eResponseCode.RESPONSE_BAD;
      }

      // With an invalid address no device contact happens and RESPONSE_SHOULD_NOT_RESPOND is
      // returned, which Initialise treats as failure.
      DeviceAddressCustom deviceAddress = new DeviceAddressCustom(CommSettings);

      if (deviceAddress.AddressValid)
      {
        m_IEDAddress = deviceAddress.IEDAddress;

        Try_GetDeviceInfo();

        mWaitOfIedTransfer.WaitOne();

        Try_CyberCell_Courier();

        mWaitOfIedTransfer.WaitOne();

        // A device with a cyber cell is first checked silently, and success skips password entry.
        // No cyber cell, or a failed silent check, leads to password entry followed by a check
        // that shows an error box on failure.
        if (CyberCellExists)
        {
          returnValue = Check_compatibility(false) ? eResponseCode.RESPONSE_OK : eResponseCode.RESPONSE_BAD;
        }
        else
        {
          returnValue = eResponseCode.RESPONSE_BAD;
        }
        if (returnValue == eResponseCode.RESPONSE_BAD)
        {
          returnValue = Enter_Password(deviceAddress.IEDAddress, false);
          if (returnValue == eResponseCode.RESPONSE_OK)
          {
            returnValue = CheckCompatibility() ? eResponseCode.RESPONSE_OK : eResponseCode.RESPONSE_BAD;
          }
        }
      }
      return returnValue;
    }

    /// <summary>
    /// Copies the cyber-security flags into the password handler before Execute and back
    /// afterwards, so whatever the handler finds out about the device updates this object for the
    /// later compatibility check. Non-Courier products throw NotSupportedException.
    /// </summary>
    private eResponseCode Enter_Password(int iedAddress, bool passwordAccepted)
    {
      eResponseCode result = eResponseCode.RESPONSE_SHOULD_NOT_RESPOND;
      cHandlePasswordEntry passwordEntry;

      if (m_ProductType == cCommsOperation.PRODUCT_TYPE.COURIER)
      {
        if (m_CSP40Rejuvenation)
        {
          passwordEntry = new cHandlePasswordEntry
                (CourierInstance, iedAddress, m_OwnerForm, m_DeviceInfo, m_UserList);
        }
        else
        {
          passwordEntry = new cHandlePasswordEntry
                (CourierInstance, iedAddress, m_OwnerForm, m_DeviceInfo);
        }

        passwordEntry.CyberCellExists = CyberCellExists;
        passwordEntry.CSVersion = CSVersion;
        passwordEntry.IsCSEd3WithoutSAT = IsCSEd3WithoutSAT;
      }
      else
      {
        throw new NotSupportedException
            (LanguageResources.GetString("NotSupportedRelayType"));
      }

      if (passwordEntry != null)
      {
        passwordEntry.Execute(passwordAccepted);
        result = passwordEntry.PasswordEntryResult;
        CyberCellExists = passwordEntry.CyberCellExists;
        CSVersion = passwordEntry.CSVersion;
        IsCSEd3WithoutSAT = passwordEntry.IsCSEd3WithoutSAT;
      }
      else
      {
        result = eResponseCode.RESPONSE_BAD;
      }

      return result;
    }

    /// <summary>
    /// Uses CommSettings.DeviceAddress rather than the stored m_IEDAddress, so CommSettings must
    /// not be null.
    /// </summary>
    public eResponseCode Enter_Password(bool passwordAccepted)
    {
      return Enter_Password(CommSettings.DeviceAddress, passwordAccepted);
    }

    private bool CheckCompatibility()
    {
      return Check_compatibility(true);
    }

    /// <summary>
    /// With showMessage false a failed check stays silent; with true the error text depends on
    /// CyberCellExists. An exception from the check is shown in an error box and counts as not
    /// compatible.
    /// </summary>
    private bool Check_compatibility(bool showMessage)
    {
      CompatiableDevice isCompatiable;
      bool isAuthenticated = false;
      if (m_ProductType == cCommsOperation.PRODUCT_TYPE.COURIER)
      {
        isCompatiable = new CompatiableDevice
              (CourierInstance, m_IEDAddress);
      }
      else
      {
        throw new NotSupportedException("Not supported relay type.");
      }

      try
      {
        if (isCompatiable != null)
        {
          isCompatiable.Execute();
          isAuthenticated = isCompatiable.IsCompatiable;
        }

        if (showMessage)
        {
          if (CyberCellExists)
          {
            if (!isAuthenticated)
            {
              MessageBox.Show(LanguageResources.GetString("DeviceIsCyberSecurityButDoesNotSupportIEC61805Standard"),
                              LanguageResources.GetString("Error"),
                              MessageBoxButtons.OK,
                              MessageBoxIcon.Error);
            }
          }
          else
          {
            if (!isAuthenticated)
            {
              MessageBox.Show(LanguageResources.GetString("DeviceDoesNotSupportIEC61850Standard"),
                              LanguageResources.GetString("Error"),
                              MessageBoxButtons.OK,
                              MessageBoxIcon.Error);
            }

          }

        }
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message,
                        LanguageResources.GetString("Error"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
        isAuthenticated = false;
      }
      return isAuthenticated;
    }

    protected virtual void Try_CyberCell_Courier()
    {
      throw new NotImplementedException("The CommsOperationAsIEDTool.Try_CyberCell_Courier() is not implemented.");
    }

    protected virtual void Try_GetDeviceInfo()
    {
      throw new NotImplementedException();
    }

    /// <summary>
    /// Always NOT_DEFINED, so the detection step in Initialise never settles a type.
    /// </summary>
    private cCommsOperation.PRODUCT_TYPE Get_IED_type()
    {
      return cCommsOperation.PRODUCT_TYPE.NOT_DEFINED;
    }

    private cCourierInstance CourierInstance { get; set; }
    /// <summary>
    /// Null before CreateC32CSInstance has run and after the last release has disposed the
    /// instance.
    /// </summary>
    protected c32cs C32CsInstance
    {
      get
      {
        if (CourierInstance != null)
        {
          return CourierInstance.Courier;
        }

        return null;
      }
    }
    public ConnectionParameters CommSettings { get; set; }

    /// <summary>
    /// Only a call made while the count is 0 creates and starts a cCourierInstance; later calls
    /// just add to the count. If starting throws, CourierInstance keeps the object that failed to
    /// start, and eError.CannotCreateCourierInstance is returned.
    /// </summary>
    private eError CreateC32CSInstance()
    {
      eError returnValue = eError.Ok;

      if (m_SharedCount == 0)
      {
        CourierInstance = new cCourierInstance();
        try
        {
          CourierInstance.Execute();
        }
        catch (Exception ex)
        {
          ErrorAdditionalMessage = ex.Message;
          returnValue = eError.CannotCreateCourierInstance;
        }
      }
      m_SharedCount++;
      
      return returnValue;
    }

    /// <summary>
    /// Disposes the instance and clears the reference once the count falls to zero or below.
    /// </summary>
    private void ReleaseC32CSInstance()
    {
      // Check the shared count and delete object if necessary
      m_SharedCount--;
      if (m_SharedCount <= 0)
      {
        if (CourierInstance != null)
        {
          CourierInstance.Dispose();
        }
        CourierInstance = null;
      }
    }

    #endregion // Public Methods

    #region Private Members
    /// <summary>
    /// Each instance has its own handle, so only its own replies end its waits. AutoReset means
    /// each Set releases exactly one WaitOne and then resets.
    /// </summary>
    private System.Threading.EventWaitHandle mWaitOfIedTransfer = new System.Threading.EventWaitHandle
        (false, System.Threading.EventResetMode.AutoReset);

    #endregion // Private Members

    #region IDisposable Support
    private bool disposedValue = false; // To detect redundant calls

    /// <summary>
    /// Only the first call does any work, and the Courier instance is released only for Courier
    /// products, which is the only type for which Initialise creates one.
    /// </summary>
    protected void Dispose(bool disposing)
    {
      if (!disposedValue)
      {
        if (disposing)
        {
          if (m_ProductType == cCommsOperation.PRODUCT_TYPE.COURIER)
          {
            ReleaseC32CSInstance();
          }
        }

        disposedValue = true;
      }
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
    #endregion

    #region ICommsOperationExtended Support
    /// <summary>
    /// Does nothing unless Initialise returned true; DOWNLOAD sends the file to the IED and UPLOAD
    /// receives it.
    /// </summary>
    public override void Execute()
    {
      OperationResult = eResponseCode.RESPONSE_SHOULD_NOT_RESPOND;

      if (m_InitOK)
      {
        switch (Operation)
        {
          case cCommsOperation.eOperation.DOWNLOAD:
            OperationResult = CallTransferOperation(frmTransfer.eTransferType.SEND_TO_IED);
            break;

          case cCommsOperation.eOperation.UPLOAD:
            OperationResult = CallTransferOperation(frmTransfer.eTransferType.RECEIVE_FROM_IED);
            break;

          default:
            break;
        }
      }
    }

    /// <summary>
    /// Non-Courier products get RESPONSE_SHOULD_NOT_RESPOND. The dialog opens only if
    /// pre-processing succeeds, but the result is read from the form either way, and any exception
    /// becomes RESPONSE_BAD.
    /// </summary>
    private eResponseCode CallTransferOperation(frmTransfer.eTransferType transferType)
    {
      eResponseCode returnValue = eResponseCode.RESPONSE_SHOULD_NOT_RESPOND;

      if (m_ProductType == cCommsOperation.PRODUCT_TYPE.COURIER)
      {
        try
        {
          frmTransfer transferOperation
              = new frmTransfer(FilePath, transferType,
              DomainValue, SubDomainValue, CourierInstance, m_IEDAddress);

          transferOperation.Owner = m_OwnerForm;
          if (transferOperation.PerformPreProcessing())
          {
            transferOperation.ShowDialog();
          }

          returnValue = transferOperation.TransferResult;
        }
        catch (Exception)
        {
          returnValue = eResponseCode.RESPONSE_BAD;
        }
      }
      return returnValue;
    }
    #endregion // ICommsOperationExtended Support
  }
}
