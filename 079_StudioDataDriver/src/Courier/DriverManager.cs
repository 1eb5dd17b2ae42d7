/*
 * Acts as the single Courier protocol driver. It checks that the C32CS COM component is
 * registered, brings up four native bridges (settings, PSL, MTE and DNP) and records which
 * features each working bridge unlocks. Callers first obtain the instance through GetInstance,
 * then call Initialize. After that, the bridge flags decide which relay type collections are
 * loaded, which port folders IsFeatureSupported accepts and which features GetSupportedFeatures
 * reports. The rest of the class builds missing folder lists for a device port, creates or wraps
 * file objects chosen by folder type, and reads or rewrites options at fixed positions in Px40
 * model numbers.
 */
using Microsoft.Win32;
using Studio.Data.Driver.Command.Courier;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
namespace Studio.Data.Driver.Courier
{
  /// <summary>
  /// The constructor is private, so the only instance comes from GetInstance. The C32CS flag, the
  /// proxy, feature and protocol lists and the date format are static, while the four bridge flags
  /// belong to that single instance.
  /// </summary>
  public class DriverManager : IDriverManager
  {
    #region Private fields

    /// <summary>
    /// Settings relay types. GetRelayTypes returns this collection for the CourierSet feature.
    /// Initialize loads it only after InitCourierBridge succeeds, and Shutdown empties it.
    /// </summary>
    private readonly ACourierRelayTypeCollection mTypes = new ACourierRelayTypeCollection();
    /// <summary>
    /// DNP relay types. Initialize loads them only when InitCourierDNPBridge succeeds, and
    /// GetRelayTypes returns them for the CourierDNP feature.
    /// </summary>
    private readonly ACourierDNPRelayTypeCollection mDNPTypes = new ACourierDNPRelayTypeCollection();
    /// <summary>
    /// MTE relay types. Initialize loads them only when InitCourierMTEBridge succeeds, and
    /// GetRelayTypes returns them for the CourierMTE feature.
    /// </summary>
    private readonly ACourierMTERelayTypeCollection mMTETypes = new ACourierMTERelayTypeCollection();

    /// <summary>
    /// Guards the second null check in GetInstance, so that two threads racing on first use build
    /// only one instance.
    /// </summary>
    private static readonly object mSyncLock = new Object();

    /// <summary>
    /// Static list of proxy factories, filled once by the constructor. ProxyFactories exposes it
    /// through a read-only wrapper.
    /// </summary>
    private static readonly List<IElementProxyFactory> mProxiesList = new List<IElementProxyFactory>();
    /// <summary>
    /// Rebuilt by every Initialize call: it is cleared first, then each bridge that starts adds its
    /// feature ids. GetSupportedFeatures hands out copies of it.
    /// </summary>
    private static readonly List<int> mFeaturesList = new List<int>();
    /// <summary>
    /// Holds the one Courier protocol id added by the constructor. ProtocolTypes returns a copy.
    /// </summary>
    private static readonly List<int> mProtocolsList = new List<int>();

    #region Flags

    /// <summary>
    /// Caches a successful C32CS check for the whole process. Once it is true, CheckC32CSInstalled
    /// returns at once and no longer reads the registry or calls the native check.
    /// </summary>
    private static bool m_bCourierC32CSState = false;
    /// <summary>
    /// Set by InitCourierBridge only after both native setup calls return 0, and cleared by
    /// ShutDownCourierBridge. It gates the settings, event, configuration and readout folders in
    /// IsFeatureSupported.
    /// </summary>
    private bool m_bCourierBridgeState = false;
    /// <summary>
    /// Set once the PSL interfaces are bound and the PSL data model path is set.
    /// ShutDownCourierPSLBridge clears it when it releases the interface.
    /// </summary>
    private bool m_bCourierPSLBridgeState = false;
    /// <summary>
    /// Set by InitCourierMTEBridge and cleared by ShutDownCourierMTEBridge. It gates the MTE
    /// folder.
    /// </summary>
    private bool m_bCourierMTEBridgeState = false;
    /// <summary>
    /// Set by InitCourierDNPBridge. It gates the DNP folder and the three binary folders in
    /// IsFeatureSupported.
    /// </summary>
    private bool m_bCourierDNPBridgeState = false;
    /// <summary>
    /// Backing store for the CommunicationLock property.
    /// </summary>
    private bool m_bCommunicationLock = false;
    #endregion Flags

    /// <summary>
    /// The single instance, created lazily under mSyncLock.
    /// </summary>
    private static DriverManager mDriverInstance = null;

    /// <summary>
    /// Keeps the control most recently returned by GetCommandControl; each call replaces it.
    /// </summary>
    private ACourierCommandControl m_pCommandControl = null;

    /// <summary>
    /// Static value that the DateFormatInEventLogs setter writes, so it is shared by every user of
    /// the class.
    /// </summary>
    private static string mDateFormatInEventLogs;
    #endregion Private fields

    #region Constructor

    /// <summary>
    /// Runs once, through GetInstance. Because the lists are static, a second instance would add
    /// all eight proxy factories and the protocol id again.
    /// </summary>
    private DriverManager()
    {
      m_bCommunicationLock = false;
      m_pCommandControl = null;

      mProxiesList.Add(new CourierSerialConnectionProxyFactory());
      mProxiesList.Add(new CourierEthernetConnectionProxyFactory());
      mProxiesList.Add(new CourierModemConnectionProxyFactory());
      mProxiesList.Add(new CourierParallelConnectionProxyFactory());
      mProxiesList.Add(new CourierDeviceProxyFactory());
      mProxiesList.Add(new CourierDevicePortProxyFactory());
      mProxiesList.Add(new CourierPSLFolderProxyFactory());
      mProxiesList.Add(new CourierDNPFolderProxyFactory());

      // Courier is the only protocol this driver registers.
      mProtocolsList.Add(DriverUtils.Driver.CourierProtocol);
    }

    #endregion Constructor

    #region Private methods

    /// <summary>
    /// Returns at once when the bridge is already up. Otherwise it runs the C32CS check, then
    /// SetDataModelsPath, then InitCallbacks; any nonzero code stops the sequence. The flag is set
    /// only after all three pass, so a failed attempt leaves it false and the next call retries
    /// from the beginning.
    /// </summary>
    private bool InitCourierBridge()
    {
      if (m_bCourierBridgeState) return true;

      if (!CheckC32CSInstalled())
      {
        EventLogger.Instance.WriteError("C32CS COM component not registered");
        return false;
      }

      // Zero means success. Any other code is written to debug output with its value, and only the
      // bridge name goes to the event log.
      int result = ACourierFileDll.SetDataModelsPath();
      if (result != 0)
      {
        Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::InitCourierBridge(): " +
            "ACourierFileDll::SetDataModelsPath() failed: " + result);
        EventLogger.Instance.WriteError(ACourierDll.CourierSnRBridgeName + " initialization failed.");
        return false;
      }

      // Callbacks are registered only after the data model path is accepted; a failure here still
      // leaves the bridge flag false.
      result = ACourierFileDll.InitCallbacks();
      if (result != 0)
      {
        Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::InitCourierBridge(): " +
            "ACourierFileDll::InitCallbacks() failed: " + result);
        EventLogger.Instance.WriteError(ACourierDll.CourierSnRBridgeName + " initialization failed.");
        return false;
      }

      m_bCourierBridgeState = true;

      return true;
    }

    /// <summary>
    /// Creates a PSLFactory COM object and stores it, as IPSLEdFileOpsEx2, in the static fields of
    /// both ACourierPSLFile and ACourierBinaryPslFile, then sets the PSL data model path. A field
    /// that already holds an interface is kept rather than replaced.
    /// </summary>
    private bool InitCourierPSLBridge()
    {
      bool rt = m_bCourierPSLBridgeState;
      if (rt) return true;

      if (!CheckC32CSInstalled())
      {
        EventLogger.Instance.WriteError("C32CS COM component not registered");
        return false;
      }

      try
      {
        // Failure to create the factory is caught by the outer handler, logged, and returns false.
        PSLFactory pslFactory = new PSLFactory();
        try
        {
          // The as cast yields null instead of throwing when the object lacks the extended
          // interface, which is why the result is tested right after.
          if (ACourierPSLFile.mPSLEdFileOpsEx2 == null && pslFactory != null)
          {
            ACourierPSLFile.mPSLEdFileOpsEx2 = pslFactory as IPSLEdFileOpsEx2;
            if (ACourierPSLFile.mPSLEdFileOpsEx2 == null)
            {
              Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::InitCourierPSLBridge(): " +
                  "Extended PSL Interface 'mPSLEdFileOpsEx2' is not available.");
              EventLogger.Instance.WriteError("Extended PSL Interface 'mPSLEdFileOpsEx2' is not available.");
              return false;
            }
          }
        }
        catch (Exception e)
        {
          Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::InitCourierPSLBridge(): " +
              "Extended PSL Interface 'mPSLEdFileOpsEx2' is not available. An exception has occurred.");
          EventLogger.Instance.WriteException(e);
          return false;
        }

        try
        {
          // The same COM object is given to the binary PSL file class, so both classes share one
          // interface; ShutDownCourierPSLBridge releases both fields.
          if (ACourierBinaryPslFile.mPSLEdFileOpsEx2 == null && pslFactory != null)
          {
            ACourierBinaryPslFile.mPSLEdFileOpsEx2 = pslFactory as IPSLEdFileOpsEx2;
            if (ACourierBinaryPslFile.mPSLEdFileOpsEx2 == null)
            {
              Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::InitCourierPSLBridge(): " +
                  "Extended PSL Interface 'IPSLEdFileOpsEx2' is not available.");
              EventLogger.Instance.WriteError("Extended PSL Interface 'IPSLEdFileOpsEx' is not available.");
              return false;
            }
          }
        }
        catch (Exception e)
        {
          Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::InitCourierPSLBridge(): " +
              "Extended PSL Interface 'IPSLEdFileOpsEx2' is not available. An exception has occurred.");
          EventLogger.Instance.WriteException(e);
          return false;
        }
      }
      catch (Exception ex)
      {
        Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::InitCourierPSLBridge(): " +
            "Error during create PslFactory object");
        EventLogger.Instance.WriteException(ex);
        return false;
      }

      // Runs only after both interface fields are bound. If it fails, those fields stay assigned
      // but the bridge flag stays false.
      int result = ACourierPSLDll.SetDataModelsPath();
      if (result != 0)
      {
        Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::InitCourierPSLBridge(): " +
            "ACourierPSLDll::SetDataModelsPath() failed: " + result);
        EventLogger.Instance.WriteError(ACourierDll.CourierPslBridgeName + " initialization failed.");
        return false;
      }

      m_bCourierPSLBridgeState = true;

      return true;
    }

    ////**********
    //
    // Initialize Courier MTE Bridge.
    //
    ////***********/
    private bool InitCourierMTEBridge()
    {
      // Follows the settings bridge pattern with a single native setup call. It is idempotent
      // while the flag is set, and a failure leaves the flag false so a later Initialize retries.
      if (m_bCourierMTEBridgeState)
        return true;

      if (!CheckC32CSInstalled())
      {
        EventLogger.Instance.WriteError("C32CS COM component not registered");
        return false;
      }

      int result = ACourierMTEDll.SetDataModelsPath();
      if (result != 0)
      {
        Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::InitCourierMTEBridge(): " +
            "ACourierMTEDll::SetDataModelsPath() failed: " + result);
        EventLogger.Instance.WriteError(ACourierDll.CourierMteBridgeName + " initialization failed.");
        return false;
      }

      m_bCourierMTEBridgeState = true;

      return true;
    }

    ////**********
    //
    // Initialize Courier DNP Bridge.
    //
    ////***********/
    private bool InitCourierDNPBridge()
    {
      // Same pattern as the MTE bridge, using the DNP library's data model path; it returns true
      // at once while the flag is set.
      if (m_bCourierDNPBridgeState)
        return true;

      if (!CheckC32CSInstalled())
      {
        EventLogger.Instance.WriteError("C32CS COM component not registered");
        return false;
      }

      int result = ACourierDNPDll.SetDataModelsPath();
      if (result != 0)
      {
        Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::InitCourierDNPBridge(): " +
            "ACourierDNPDll::SetDataModelsPath() failed: " + result);
        EventLogger.Instance.WriteError(ACourierDll.CourierDnpBridgeName + " initialization failed.");
        return false;
      }

      m_bCourierDNPBridgeState = true;

      return true;
    }

    #region ShutDownCourierBridge

    /// <summary>
    /// Does nothing unless the bridge is up. A nonzero code from CFWShut is only written to debug
    /// output, and the flag is cleared either way, so a later Initialize runs InitCourierBridge
    /// again.
    /// </summary>
    private void ShutDownCourierBridge()
    {
      if (m_bCourierBridgeState)
      {
        int result = ACourierFileDll.CFWShut();
        if (result != 0)
        {
          int resultLocalCopy = result;
          Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::ShutDownCourierBridge(): " + "ACourierFileDll::CFWShut() failed - " + resultLocalCopy);
        }

        m_bCourierBridgeState = false;
      }
    }

    #endregion ShutDownCourierBridge

    #region ShutDownCourierPSLBridge

    /// <summary>
    /// Keyed on the PSL interface field rather than on the bridge flag. It closes the interface and
    /// releases the COM object through both static fields, then forces a collection and waits for
    /// finalizers so released wrappers are finalized before the flag is cleared.
    /// </summary>
    private void ShutDownCourierPSLBridge()
    {
      if (ACourierPSLFile.mPSLEdFileOpsEx2 != null)
      {
        ACourierPSLFile.mPSLEdFileOpsEx2.Close();
        Marshal.FinalReleaseComObject(ACourierPSLFile.mPSLEdFileOpsEx2);
        ACourierPSLFile.mPSLEdFileOpsEx2 = null;
        Marshal.FinalReleaseComObject(ACourierBinaryPslFile.mPSLEdFileOpsEx2);
        ACourierBinaryPslFile.mPSLEdFileOpsEx2 = null;
        GC.Collect();
        GC.WaitForPendingFinalizers();
        System.Threading.Thread.Sleep(500);

        m_bCourierPSLBridgeState = false;
      }
    }

    #endregion ShutDownCourierPSLBridge

    ////**********
    //
    // Shutdown Courier MTE Bridge.
    //
    ////***********/
    #region ShutDownCourierMTEBridge

    private void ShutDownCourierMTEBridge()
    {
      // Mirrors ShutDownCourierBridge. A failed CourierMTEShut is logged to debug output only, and
      // the flag is cleared regardless.
      if (m_bCourierMTEBridgeState)
      {
        int result = ACourierMTEDll.CourierMTEShut();
        if (result != 0)
        {
          int resultLocalCopy = result;
          Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::ShutDownCourierMTEBridge(): " + "ACourierMTEDll::CourierMTEShut() failed - " + resultLocalCopy);
        }

        m_bCourierMTEBridgeState = false;
      }
    }

    #endregion ShutDownCourierMTEBridge

    #region ShutDownCourierDNPBridge

    private void ShutDownCourierDNPBridge()
    {
    }

    #endregion ShutDownCourierDNPBridge

    #region KillPSLEditor

    /// <summary>
    /// Looks up processes by the name "PSL Editor" and kills only the first one returned. Any
    /// exception, such as the process having already exited, is written to debug output and
    /// otherwise ignored.
    /// </summary>
    private void KillPSLEditor()
    {
      try
      {
        Process[] proceccArray = Process.GetProcessesByName("PSL Editor");
        if (proceccArray != null && proceccArray.Length > 0)
        {
          proceccArray[0].Kill();
          return;
        }
      }
      catch (Exception e)
      {
        Debug.WriteLine(e.Message);
      }
    }

    #endregion KillPSLEditor

    #region CreateSettingsFile

    /// <summary>
    /// Copies the device's identity onto a new settings file. Issue is set only when the device has
    /// one, so otherwise the file keeps its own. After Create returns 0 it prepends a model line to
    /// the header description and calls Write. A nonzero result from either call gives null. For
    /// model P141 and an existing header X, the header becomes "Model: P141", a newline, then X.
    /// </summary>
    private object CreateSettingsFile(string path, DataDevice device)
    {
      ACourierFile file = new ACourierFile();

      file.FileName = Path.GetFileName(path);
      file.FilePath = Path.GetDirectoryName(path);
      file.Type = device.Type;
      file.Model = device.Model;
      file.Language = device.Language;
      file.DataModel = device.DataModel;
      if (!string.IsNullOrEmpty(device.ModelIssue))
        file.Issue = device.ModelIssue;
      if (file.Create() == 0)
      {
        file.UserHeaderDescription = string.Format("Model: {0}{1}{2}", device.Model, Environment.NewLine, file.UserHeaderDescription);
        if (file.Write() == 0)
        {
          return file;
        }
      }

      return null;
    }

    #endregion CreateSettingsFile

    #region CreatePSLFile

    /// <summary>
    /// Sets a fixed group id of 1 and a fixed reference text, then calls Create only; there is no
    /// Write step. It returns null when Create returns nonzero.
    /// </summary>
    private object CreatePSLFile(string path, DataDevice device)
    {
      ACourierPSLFile file = new ACourierPSLFile();

      file.FileName = Path.GetFileName(path);
      file.FilePath = Path.GetDirectoryName(path);
      file.Type = device.Type;
      file.Model = device.Model;
      file.Language = device.Language;
      file.GroupID = 1;
      file.ReferenceID = "Created by MS1 Studio";

      if (file.Create() == 0)
      {
        return file;
      }

      return null;
    }

    #endregion CreatePSLFile

    #region CreateMenuFile

    /// <summary>
    /// Splits an issue written in parentheses out of the model string; a model with no opening
    /// parenthesis takes its issue from ModelIssue instead. It returns the file only when Create
    /// returns 0.
    /// </summary>
    private object CreateMenuFile(string path, DataDevice device)
    {
      ACourierMTEFile file = new ACourierMTEFile();

      file.FileName = Path.GetFileName(path);
      file.FilePath = Path.GetDirectoryName(path);
      file.Type = device.Type;
      file.Model = device.Model;
      file.Language = device.Language;

      // IssueInfo property should be assigned separately for 
      // TCF2 format device. For MS1 format device, IssueInfo is combined with
      // Model property.
      int nStPos = file.Model.IndexOf('(');

      if (nStPos != -1)
      {
        int nEdPos = file.Model.IndexOf(')');
        // Takes the text between the first '(' and the first ')'. For "P443 (A)": nStPos is 5 and
        // nEdPos is 7, so Substring(6, 1) gives "A".
        file.Issue = file.Model.Substring(nStPos + 1, (nEdPos - nStPos - 1)).Trim();
        // Remove keeps "P443 ", and TrimEnd with an empty character array trims trailing white
        // space, which leaves "P443".
        file.Model = file.Model.Remove(nStPos).TrimEnd(new char[] { });
      }
      else
      {
        file.Issue = device.ModelIssue;
      }

      if (file.Create() == 0)
      {
        return file;
      }
      else
      {
        return null;
      }
    }

    #endregion CreateMenuFile

    #region CreateDNPFile

    /// <summary>
    /// Only names and identity are set before Create; a nonzero result gives null.
    /// </summary>
    private object CreateDNPFile(string path, DataDevice device)
    {
      ACourierDNPFile file = new ACourierDNPFile();

      file.FileName = Path.GetFileName(path);
      file.FilePath = Path.GetDirectoryName(path);
      file.Type = device.Type;
      file.Model = device.Model;
      file.Language = device.Language;


      if (file.Create() == 0)
      {
        return file;
      }
      else
      {
        return null;
      }
    }

    #endregion CreateDNPFile

    #region CreateReadout

    /// <summary>
    /// Same shape as the DNP case: it returns the readout file when Create returns 0 and null
    /// otherwise.
    /// </summary>
    private object CreateReadout(string path, DataDevice device)
    {
      ACourierReadoutFile file = new ACourierReadoutFile();

      file.Type = device.Type;
      file.Model = device.Model;
      file.Language = device.Language;

      file.FileName = Path.GetFileName(path);
      file.FilePath = Path.GetDirectoryName(path);

      if (file.Create() == 0)
      {
        return file;
      }
      else
      {
        return null;
      }
    }

    #endregion CreateReadout

    #region CreateBinaryPslFile

    /// <summary>
    /// Unlike the other Create methods, no Create or Write call is made, so the object comes back
    /// without being persisted and is never null.
    /// </summary>
    private object CreateBinaryPslFile(string path, DataDevice device)
    {
      ACourierBinaryPslFile file = new ACourierBinaryPslFile();

      file.FileName = Path.GetFileName(path);
      file.FilePath = Path.GetDirectoryName(path);
      file.Type = device.Type;
      file.Model = device.Model;
      file.Language = device.Language;

      return file;
    }

    #endregion CreateBinaryPslFile

    #region CreateBinaryMclFile

    /// <summary>
    /// Same as CreateBinaryPslFile for MCL files: the object is built and returned without a Create
    /// call.
    /// </summary>
    private object CreateBinaryMclFile(string path, DataDevice device)
    {
      ACourierBinaryMclFile file = new ACourierBinaryMclFile();

      file.FileName = Path.GetFileName(path);
      file.FilePath = Path.GetDirectoryName(path);
      file.Type = device.Type;
      file.Model = device.Model;
      file.Language = device.Language;

      return file;
    }

    #endregion CreateBinaryMclFile

    #region CreateBinaryCidFile

    /// <summary>
    /// Same as CreateBinaryPslFile for CID files: the object is built and returned without a Create
    /// call.
    /// </summary>
    private object CreateBinaryCidFile(string path, DataDevice device)
    {
      ACourierBinaryCidFile file = new ACourierBinaryCidFile();

      file.FileName = Path.GetFileName(path);
      file.FilePath = Path.GetDirectoryName(path);
      file.Type = device.Type;
      file.Model = device.Model;
      file.Language = device.Language;

      return file;
    }

    #endregion CreateBinaryCidFile

    #endregion Private methods

    /// <summary>
    /// Stores the parameters in a static field on ACourierPSLFile, so each call overwrites the
    /// value seen by every PSL file object. It always returns true.
    /// </summary>
    public virtual bool SetupConnection(IConnectionParameters connParameters, IntPtr connTunnelHandle)
    {
      ACourierPSLFile.mConnParameters = connParameters;
      return true;
    }

    #region Public static methods

    /// <summary>
    /// Edition 2 needs both the IEC 61850 option and the Ethernet CALVITEC card. Either one alone gives
    /// false.
    /// </summary>
    public static bool IsIEC61850Ed2Protocol(string modelNumber)
    {
      // The && operator short-circuits, so the CALVITEC card query is skipped when the IEC 61850
      // check already fails.
      if (ACourierFileDll.CFWIsIEC61850Protocol(modelNumber) &&
          ACourierFileDll.CFWIsEthernetCALVITECCard(modelNumber))
      {
        return true;
      }
      else
      {
        return false;
      }
    }

    public static bool IsEthernetCALVITECCard(string modelNumber)
    {
      return ACourierFileDll.CFWIsEthernetCALVITECCard(modelNumber);
    }

    public static bool IsIEC61850Protocol(string modelNumber)
    {
      return ACourierFileDll.CFWIsIEC61850Protocol(modelNumber);
    }

    public static bool IsPx40Device(string modelNumber)
    {
      return ACourierFileDll.CFWIsPx40Device(modelNumber);
    }

    /// <summary>
    /// Non-Px40 models give false. Otherwise it reads the character at index and reports whether it
    /// differs from '?', the same mark that Px40UndefinedMarkOption returns. The index must lie
    /// within the string.
    /// </summary>
    public static bool ProtocolOptionIsDefined(string modelNumber, int index)
    {
      if (!ACourierFileDll.CFWIsPx40Device(modelNumber))
      {
        return false;
      }

      char charIEC = modelNumber[index];
      return charIEC == '?' ? false : true;
    }

    /// <summary>
    /// Requires, in order, a Px40 model, a defined option at position 8 and the DNP library's own
    /// check. The first test that fails returns false without the later calls.
    /// </summary>
    public static bool IsDNP3Protocol(string modelNumber)
    {
      if (!ACourierFileDll.CFWIsPx40Device(modelNumber))
      {
        return false;
      }
      if (!ProtocolOptionIsDefined(modelNumber, 8))
      {
        return false;
      }

      return ACourierDNPDll.CourierIsDNP3Protocol(modelNumber);
    }

    /// <summary>
    /// Upper-cases the model and tests its ninth character against 6, 7, 9 and B. For example, 'b'
    /// becomes 'B' and gives true, while the letters G, H, J and L that
    /// UpdateModelNumberProtOptionDependingOnSAT writes give false.
    /// </summary>
    public static bool IsSATorNoSATCapable(string modelNumber)
    {
      if (!ACourierFileDll.CFWIsPx40Device(modelNumber))
      {
        return false;
      }

      string labelsStr = "679B";
      char labelChar = modelNumber.ToUpper()[8];
      return labelsStr.Contains(Convert.ToString(labelChar));
    }

    /// <summary>
    /// Only the ninth character changes. With isSAT true, 6, 7, 9 and B become G, H, J and L; with
    /// false, the mapping runs the other way. Any other character, and every non-Px40 model, is
    /// returned unchanged. A ninth character of '7' becomes 'H' and returns to '7' when called
    /// again with false.
    /// </summary>
    public static string UpdateModelNumberProtOptionDependingOnSAT(string modelNumber, bool isSAT)
    {
      if (!ACourierFileDll.CFWIsPx40Device(modelNumber))
      {
        return modelNumber;
      }

      // The switch reads the upper-cased character, but the builder starts from the original
      // string, so all other positions keep their case.
      char protOpChar = modelNumber.ToUpper()[8];
      StringBuilder retValue = new StringBuilder(modelNumber);

      if (isSAT)
      {
        switch (protOpChar)
        {
          case '6':
            retValue[8] = 'G';
            break;
          case '7':
            retValue[8] = 'H';
            break;
          case '9':
            retValue[8] = 'J';
            break;
          case 'B':
            retValue[8] = 'L';
            break;
          default:
            break;
        }

      }
      else
      {
        switch (protOpChar)
        {
          case 'G':
            retValue[8] = '6';
            break;
          case 'H':
            retValue[8] = '7';
            break;
          case 'J':
            retValue[8] = '9';
            break;
          case 'L':
            retValue[8] = 'B';
            break;
          default:
            break;
        }
      }

      return retValue.ToString();
    }

    /// <summary>
    /// Asked of the native library on every read; the value is not cached.
    /// </summary>
    public static int Px40ModelNumberLength
    {
      get
      {
        return ACourierFileDll.CFWGetPx40ModelNumberLength();
      }
    }

    /// <summary>
    /// Returns the '?' undefined-option mark as a signed byte (63).
    /// </summary>
    public static sbyte Px40UndefinedMarkOption
    {
      get
      {
        return (sbyte)'?';
      }
    }

    /// <summary>
    /// Double-checked locking: the outer test avoids taking the lock once the instance exists. The
    /// inner test stops a second thread that passed the outer test from building another instance
    /// and adding the static list entries again.
    /// </summary>
    public static DriverManager GetInstance()
    {
      if (mDriverInstance == null)
      {
        lock (mSyncLock)
        {
          if (mDriverInstance == null)
          {
            mDriverInstance = new DriverManager();
          }
        }
      }

      return mDriverInstance;
    }

    #endregion Public static methods

    #region IDriverManager Members

    /// <summary>
    /// Only a positive result is cached. First the ProgID is resolved to a type; failing that, the
    /// registry is read. If either finds the component, the native CheckC32CS must also return 0. A
    /// failed run caches nothing, so the next call repeats every step, and exceptions reach only
    /// debug output.
    /// </summary>
    public static bool CheckC32CSInstalled()
    {
      RegistryKey courierKey = null, c32CSKey = null;
      object classValue = null;
      Type courierType = null;
      Exception typeException = null;
      Exception propertyException = null;
      string libraryName = null;
      Exception comException = null;
      object classID = null;

      if (m_bCourierC32CSState == true)
      {
        return true;
      }

      // try to check type
      try
      {
        // First test: resolve the ProgID, through the COM activation stand-in (Mono has no COM);
        // null when no class of the program carries it.
        courierType = Jet.OleDb.ComActivation.GetTypeFromProgID("SE.C32");
        // A resolved type only sets the flag; the Type object is dropped right after.
        m_bCourierC32CSState = courierType != null;
        courierType = null;
      }
      catch (Exception e)
      {
        typeException = e;
        m_bCourierC32CSState = false;
        Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::CheckC32CSInstalled(): " +
            "Exception when tring to get type for C32CS component");
        Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::CheckC32CSInstalled(): " +
            typeException.Message);
      }

      if (m_bCourierC32CSState != true)
      {
        c32CSKey = null;
        courierKey = null;
        try
        {
          // Fallback: the default value of the CurVer key names a versioned ProgID, say X, and the
          // default value under "X\CLSID" must be present for the check to pass.
          c32CSKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("SE.C32\\CurVer");
          if (c32CSKey != null)
          {
            classValue = c32CSKey.GetValue(String.Empty);

            if (classValue != null)
            {
              libraryName = classValue as String;
              courierKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey
              (String.Format(@"{0}\CLSID", libraryName));

              if (courierKey != null)
              {
                classID = courierKey.GetValue(String.Empty);
                m_bCourierC32CSState = classID != null;
              }
            }
          }
        }
        catch (Exception e)
        {
          comException = e;
          m_bCourierC32CSState = false;
          Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::CheckC32CSInstalled(): " +
              "Exception when tring to get type for C32CS component");
          Debug.WriteLine("Studio::Data::Driver::Courier::DriverManager::CheckC32CSInstalled(): " +
              comException.Message);
        }
        finally
        {
          // The finally block closes whichever keys were opened, including when a lookup throws.
          if (courierKey != null)
            courierKey.Close();
          if (c32CSKey != null)
            c32CSKey.Close();
        }
      }


      // Runs on every uncached call that found the registration. A nonzero native result undoes
      // the positive flag and logs the failure.
      if (m_bCourierC32CSState)
      {
        if (ACourierFileDll.CheckC32CS() != 0)
        {
          EventLogger.Instance.WriteError("C32CS initialization failed.");
          m_bCourierC32CSState = false;
        }
      }

      return m_bCourierC32CSState;
    }

    //******************
    //Get Relay Type Collection 
    //********************************
    public virtual ARelayTypeCollection GetRelayTypes(int feature)
    {
      // Maps three feature ids to their collections. Any other id, for example CourierEvt or
      // CourierPSL, gives null.
      if (feature == DriverUtils.Feature.CourierSet)
        return mTypes;
      else if (feature == DriverUtils.Feature.CourierDNP)
        return mDNPTypes;
      else if (feature == DriverUtils.Feature.CourierMTE)
        return mMTETypes;
      return null;
    }

    public virtual bool IsDNP3Supported
    {
      get { return true; }
    }

    /// <summary>
    /// Null or empty values are ignored. The three libraries are switched in order (settings, DNP,
    /// MTE), and the first nonzero code throws, so the libraries before it keep the new language
    /// while those after it keep the old one.
    /// </summary>
    public virtual string UILanguage
    {
      set
      {
        // Added DNP UI Language 
        if (!string.IsNullOrEmpty(value))
        {
          int nRetVal = ACourierFileDll.SetUILanguage(value);
          if (nRetVal != 0)
            throw new Exception("An error occured during changing language for Courier SAR Bridge.");

          nRetVal = ACourierDNPDll.SetUILanguage(value);
          if (nRetVal != 0)
            throw new Exception("An error occured during changing language for Courier DNP Bridge.");

          nRetVal = ACourierMTEDll.SetUILanguage(value);
          if (nRetVal != 0)
            throw new Exception("An error occured during changing language for Courier MTE Bridge.");
        }
      }
    }

    public virtual string StorageDirectory
    {
      set
      {
      }
    }

    public virtual string DataModelDirectory
    {
      get { return String.Empty; }
    }

    /// <summary>
    /// True only when the C32CS check has passed and the settings bridge is up; the PSL, MTE and
    /// DNP bridges do not count.
    /// </summary>
    public virtual bool IsBridgeInitialized
    {
      get
      {
        return m_bCourierC32CSState && m_bCourierBridgeState;
      }
    }

    public virtual bool GeneralDriver
    {
      get { return true; }
    }

    public virtual bool CommunicationLock
    {
      get
      {
        return m_bCommunicationLock;
      }

      set
      {
        m_bCommunicationLock = value;
      }
    }

    /// <summary>
    /// The read-only wrapper is a view over the live static list, not a copy.
    /// </summary>
    public virtual ReadOnlyCollection<IElementProxyFactory> ProxyFactories
    {
      get
      {
        return mProxiesList.AsReadOnly();
      }
    }

    /// <summary>
    /// Acts only on a model of at least nine characters. A ninth character of '2' adds IEC
    /// 60870-5-103 and '3' adds VDEW; any other character adds nothing.
    /// </summary>
    public virtual void AnalyzeDeviceFeatures(DataDevice device)
    {
      if (device != null
          && !string.IsNullOrEmpty(device.Model)
          && device.Model.Length > 8)
      {
        if (device.Model[8] == '2')
        {
          device.AddSupportedProtocol(DriverUtils.Driver.IEC60870_5_103Protocol);
        }
        if (device.Model[8] == '3')
        {
          device.AddSupportedProtocol(DriverUtils.Driver.VDEW3Protocol);
        }
      }
    }

    /// <summary>
    /// Returns only the folders the port lacks, each with id -1, so a port that already has them
    /// all gets an empty list. The port's parent must be a DataDevice. Which folders are offered
    /// depends on whether the device type matches the MTE Px family mask, on the protocol checks of
    /// the model and on whether the device is a template.
    /// </summary>
    public virtual ReadOnlyCollection<DataFileFolder> PrepareDevicePortFolders(DataDevicePort port)
    {
      // Collects the folder type ids already present on the port, so that no folder type is added
      // twice.
      List<int> availFolders = new List<int>(new List<int>());
      if (port.Elements != null)
      {
        foreach (IElement e in port.Elements)
        {
          DataFileFolder folder = e as DataFileFolder;
          if (folder != null)
          {
            availFolders.Add(folder.FolderTypeId);
          }
        }
      }
      DataDevice device = (DataDevice)port.Parent;
      // A null or empty type counts as outside the MTE Px family, which skips every MTE-only
      // folder below.
      bool isMtePxDevice = !string.IsNullOrEmpty(device.Type) &&
          Regex.IsMatch(device.Type, DriverUtils.Driver.MtePxTypeFamilyMask);

      List<DataFileFolder> folders = new List<DataFileFolder>();

      // The settings folder is offered for every device.
      if (!availFolders.Contains(DriverUtils.FileFolder.CourierSET))
      {
        folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.CourierSET,
            string.Empty, string.Empty, string.Empty, DriverUtils.FileExtension.Set, port));
      }

      if (isMtePxDevice)
      {
        // The DNP folder also needs the model to pass IsDNP3Protocol: Px40, a defined ninth
        // character and the DNP library's check.
        if (IsDNP3Protocol(device.Model) &&
            !availFolders.Contains(DriverUtils.FileFolder.CourierDNP))
        {
          folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.CourierDNP,
              string.Empty, string.Empty, string.Empty, DriverUtils.FileExtension.Dnp, port));
        }

        // Binary MCL folder
        if (ACourierFileDll.CFWIsIEC61850Protocol(device.Model))
        {
          // MCL needs IEC 61850. CID sits inside the same branch and also needs the CALVITEC card
          // check, so a model without IEC 61850 gets neither folder.
          if (!availFolders.Contains(DriverUtils.FileFolder.BinaryMclCourier))
          {
            folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.BinaryMclCourier,
                string.Empty, string.Empty, string.Empty, DriverUtils.FileExtension.Mcl, port));
          }

          // CID folder
          if (IsIEC61850Ed2Protocol(device.Model))
          {
            if (!availFolders.Contains(DriverUtils.FileFolder.BinaryCidCourier))
            {
              folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.BinaryCidCourier,
                  string.Empty, string.Empty, string.Empty, DriverUtils.FileExtension.Cid, port));
            }
          }
        }

        // The binary PSL and binary language folders are offered for every MTE Px device, whatever
        // its protocol options.
        if (!availFolders.Contains(DriverUtils.FileFolder.BinaryPslCourier))
        {
          folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.BinaryPslCourier,
              string.Empty, string.Empty, string.Empty, DriverUtils.FileExtension.Psl, port));
        }

        if (!availFolders.Contains(DriverUtils.FileFolder.BinaryCourier))
        {
          folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.BinaryCourier,
              string.Empty, string.Empty, string.Empty, DriverUtils.FileExtension.Lng, port));
        }
      }

      // for MS1 and Px 40
      if (!device.IsTemplate)
      {
        // Template devices get no event, configuration or readout folders.
        if (!availFolders.Contains(DriverUtils.FileFolder.CourierEVT))
        {
          folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.CourierEVT,
              string.Empty, string.Empty, string.Empty, DriverUtils.FileExtension.Evt, port));
        }
        if (!availFolders.Contains(DriverUtils.FileFolder.CourierCFG))
        {
          folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.CourierCFG,
              string.Empty, string.Empty, string.Empty, DriverUtils.FileExtension.Cfg, port));
        }
        if (!availFolders.Contains(DriverUtils.FileFolder.ReadoutCourier))
        {
          // The readout folder accepts two extensions joined by a semicolon.
          folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.ReadoutCourier,
              string.Empty, string.Empty, string.Empty, string.Format("{0};{1}", DriverUtils.FileExtension.Rdt, DriverUtils.FileExtension.Rdt2), port));
        }
      }

      // only for mte devices
      if (isMtePxDevice)
      {
        // The PSL and MTE folders are added after the template-dependent ones, which sets their
        // place in the returned list.
        if (!availFolders.Contains(DriverUtils.FileFolder.CourierPSL))
        {
          folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.CourierPSL,
              string.Empty, string.Empty, string.Empty, DriverUtils.FileExtension.Psl, port));
        }

        if (!availFolders.Contains(DriverUtils.FileFolder.CourierMTE))
        {
          folders.Add(new DataFileFolder(-1, DriverUtils.FileFolder.CourierMTE,
              string.Empty, string.Empty, string.Empty, DriverUtils.FileExtension.Mte, port));
        }
      }

      return folders.AsReadOnly();
    }

    /// <summary>
    /// Returns null rather than an empty collection.
    /// </summary>
    public virtual ReadOnlyCollection<DataFileFolder> UpdateDevicePortFolders(DataDevicePort port)
    {
      //not needed
      return null;
    }

    /// <summary>
    /// Forwards to the three-argument overload; the ICD template path has no effect on the result.
    /// </summary>
    public virtual object CreateFile(string path, DataDevice device, FileFolderEnum type, string icdTemplatePath)
    {
      return CreateFile(path, device, type);
    }

    /// <summary>
    /// The binary kinds always return an object. The settings, PSL, MTE, DNP and readout kinds give
    /// null when their native Create or Write fails. Every other kind, including CourierCfg and
    /// CourierEvt, throws with the type and device in the message.
    /// </summary>
    public virtual object CreateFile(string path, DataDevice device, FileFolderEnum type)
    {
      switch (type)
      {
        case FileFolderEnum.CourierSet:
          return CreateSettingsFile(path, device);

        case FileFolderEnum.CourierPsl:
          return CreatePSLFile(path, device);

        case FileFolderEnum.CourierMte:
          return CreateMenuFile(path, device);

        case FileFolderEnum.CourierDnp:
          return CreateDNPFile(path, device);

        case FileFolderEnum.ReadoutCourier:
          return CreateReadout(path, device);

        case FileFolderEnum.BinaryPslCourier:
          return CreateBinaryPslFile(path, device);

        case FileFolderEnum.BinaryMclCourier:
          return CreateBinaryMclFile(path, device);

        case FileFolderEnum.BinaryCidCourier:
          return CreateBinaryCidFile(path, device);
      }

      throw new Exception(string.Format("Not implemented. FileFolderType: {0}. Device: {1}.", type, device));
    }

    public virtual string[] GetIcdFiles(string path, DataDevice device, FileFolderEnum type)
    {
      //No icd files required
      return null;
    }

    /// <summary>
    /// When fileExits is true, a path with no file gives null; when it is false, no existence check
    /// is made. Only the settings and binary PSL cases read the device, and both accept null. Types
    /// not listed, such as ReadoutCourier, give null.
    /// </summary>
    public virtual object GetFileWrapper(string path, DataDevice device, FileFolderEnum type, bool fileExits)
    {
      if (fileExits && !System.IO.File.Exists(path))
        return null;

      switch (type)
      {
        case FileFolderEnum.CourierSet:
          ACourierFile file = new ACourierFile();
          file.FilePath = Path.GetDirectoryName(path);
          file.FileName = Path.GetFileName(path);
          if (device != null)
            file.DataModel = device.DataModel;
          return file;

        // monitor file types
        case FileFolderEnum.CourierCfg:
          ACourierDRFile drFile = new ACourierDRFile();
          drFile.FileName = Path.GetFileName(path);
          drFile.FilePath = Path.GetDirectoryName(path);
          return drFile;

        case FileFolderEnum.CourierEvt:
          ACourierEventFile evtFile = new ACourierEventFile();
          evtFile.FilePath = Path.GetDirectoryName(path);
          evtFile.FileName = Path.GetFileName(path);
          return evtFile;

        case FileFolderEnum.CourierPsl:
          ACourierPSLFile pslFile = new ACourierPSLFile();
          pslFile.FilePath = Path.GetDirectoryName(path);
          pslFile.FileName = Path.GetFileName(path);
          return pslFile;

        case FileFolderEnum.CourierMte:
          ACourierMTEFile mteFile = new ACourierMTEFile();
          mteFile.FilePath = Path.GetDirectoryName(path);
          mteFile.FileName = Path.GetFileName(path);
          return mteFile;

        case FileFolderEnum.CourierDnp:
          ACourierDNPFile dnpFile = new ACourierDNPFile();
          dnpFile.FilePath = Path.GetDirectoryName(path);
          dnpFile.FileName = Path.GetFileName(path);
          return dnpFile;

        case FileFolderEnum.BinaryPslCourier:
          ACourierBinaryPslFile binaryPslFile = new ACourierBinaryPslFile();
          binaryPslFile.FilePath = Path.GetDirectoryName(path);
          binaryPslFile.FileName = Path.GetFileName(path);
          if (device != null)
          {
            binaryPslFile.Model = device.Model;
            binaryPslFile.Language = device.Language;
          }
          return binaryPslFile;

        case FileFolderEnum.BinaryMclCourier:
          ACourierBinaryMclFile binaryMclFile = new ACourierBinaryMclFile();
          binaryMclFile.FilePath = Path.GetDirectoryName(path);
          binaryMclFile.FileName = Path.GetFileName(path);
          return binaryMclFile;

        case FileFolderEnum.BinaryCidCourier:
          ACourierBinaryCidFile binaryCidFile = new ACourierBinaryCidFile();
          binaryCidFile.FilePath = Path.GetDirectoryName(path);
          binaryCidFile.FileName = Path.GetFileName(path);
          return binaryCidFile;
      }

      return null;
    }


    /// <summary>
    /// Clears the feature list, then tries each bridge in turn. Each attempt is independent, so a
    /// failing bridge only leaves out its own features and relay types. Bridges already up return
    /// true at once, so a repeated call adds their features again.
    /// </summary>
    public virtual void Initialize(ValueType windowHandle)
    {
      mFeaturesList.Clear();

      // On success, the settings, event, configuration and readout features are recorded and the
      // settings relay types are loaded.
      if (this.InitCourierBridge())
      {
        mFeaturesList.Add(DriverUtils.Feature.CourierSet);
        mFeaturesList.Add(DriverUtils.Feature.CourierEvt);
        mFeaturesList.Add(DriverUtils.Feature.CourierCfg);
        mFeaturesList.Add(DriverUtils.Feature.CourierReadout);

        ((ALoadedCollection<ARelayType>)mTypes).Load();
      }

      if (InitCourierPSLBridge())
      {
        mFeaturesList.Add(DriverUtils.Feature.CourierPSL);
      }

      if (InitCourierMTEBridge())
      {
        mFeaturesList.Add(DriverUtils.Feature.CourierMTE);
        ((ALoadedCollection<ARelayType>)mMTETypes).Load();
      }

      // The DNP bridge also unlocks the binary MCL, CID and PSL features, which matches the
      // folders that IsFeatureSupported ties to the DNP flag.
      if (InitCourierDNPBridge())
      {
        mFeaturesList.Add(DriverUtils.Feature.CourierDNP);
        mFeaturesList.Add(DriverUtils.Feature.BinaryMclCourier);
        mFeaturesList.Add(DriverUtils.Feature.BinaryCidCourier);
        mFeaturesList.Add(DriverUtils.Feature.BinaryPslCourier);
        ((ALoadedCollection<ARelayType>)mDNPTypes).Load();
      }
    }

    public virtual void ReInitialize()
    {
    }

    /// <summary>
    /// Empties the three relay type collections, then shuts down the settings, PSL and MTE bridges
    /// in that order. The feature list and the cached C32CS flag are left as they are.
    /// </summary>
    public virtual void Shutdown()
    {
      ((Collection<ARelayType>)mTypes).Clear();

      ((Collection<ARelayType>)mDNPTypes).Clear();

      ((Collection<ARelayType>)mMTETypes).Clear();
      ShutDownCourierBridge();
      ShutDownCourierPSLBridge();
      ShutDownCourierMTEBridge();
    }

    #endregion IDriverManager Members

    #region Properties

    /// <summary>
    /// Reports the cached flag without running the check, so it stays false until
    /// CheckC32CSInstalled has succeeded.
    /// </summary>
    public static bool C32CSInstalled
    {
      get { return m_bCourierC32CSState; }
    }

    // property to get the CourierBridgeInitialize flag
    public bool CourierBridgeInitialized
    {
      get { return m_bCourierBridgeState; }
    }

    public bool PSLBridgeInitialized
    {
      get { return m_bCourierPSLBridgeState; }
    }

    public bool MTEBridgeInitialized
    {
      get { return m_bCourierMTEBridgeState; }
    }

    public bool DNPBridgeInitialized
    {
      get { return m_bCourierDNPBridgeState; }
    }
    #endregion Properties

    /// <summary>
    /// Builds a new control for the given connection on every call and remembers it in
    /// m_pCommandControl.
    /// </summary>
    public virtual AbstractCommandControl GetCommandControl(IConnectionProxy conn)
    {
      ACourierCommandControl COMMUNICATIONCONTROL = new ACourierCommandControl(conn);
      m_pCommandControl = COMMUNICATIONCONTROL;
      return COMMUNICATIONCONTROL;
    }

    //************
    //Retrieves a CourierErrorListWrapper
    //required by DeviceErrorList to build a DeviceErrorList
    //based on the Source of the Error List.
    //*************
    public virtual AErrorListWrapper GetErrorListWrapper(AErrorListWrapper.ErrorListSource eSource)
    {
      return new ACourierErrorListWrapper(eSource);
    }

    /// <summary>
    /// Write-only. It sets a static field, so the value is shared by all users of the class.
    /// </summary>
    public virtual string DateFormatInEventLogs
    {
      set { DriverManager.mDateFormatInEventLogs = value; }
    }

    /// <summary>
    /// Returns a copy, so callers cannot change the static list.
    /// </summary>
    public virtual int[] ProtocolTypes
    {
      get { return mProtocolsList.ToArray(); }
    }

    /// <summary>
    /// Returns a copy of the features recorded by the last Initialize, and only for the Courier
    /// protocol; any other id gives null.
    /// </summary>
    public virtual int[] GetSupportedFeatures(int protocol)
    {
      if (protocol == DriverUtils.Driver.CourierProtocol)
        return mFeaturesList.ToArray();
      return null;
    }

    public virtual string GetProtocolName()
    {
      return GetProtocolName(DriverUtils.Driver.CourierProtocol);
    }

    /// <summary>
    /// Any protocol other than Courier gives an empty string.
    /// </summary>
    public virtual string GetProtocolName(int protocol)
    {
      if (protocol == DriverUtils.Driver.CourierProtocol)
        return "Courier";
      return String.Empty;
    }

    /// <summary>
    /// A null device gives an empty string. Otherwise the name is built from model, issue, language
    /// and data model.
    /// </summary>
    public virtual string GetDataModelFullName(DataDevice device)
    {
      string datamodelname = string.Empty;
      if (device != null)
      {
        datamodelname = ACourierFile.GetDataModelFullName(device.Model, device.ModelIssue, device.Language, device.DataModel);
      }

      return datamodelname;
    }

    /// <summary>
    /// A null device gives an empty string. The supplier is derived from the device's full data
    /// model path.
    /// </summary>
    public virtual string GetDataModelSupplierName(DataDevice device)
    {
      string supplier = string.Empty;
      if (device != null)
      {
        supplier = ACourierFile.GetDataModelSupplierName(device.DataModelFullPath);
      }

      return supplier;
    }

    /// <summary>
    /// Passes only the data model name, without the model, issue and language used by
    /// GetDataModelFullName.
    /// </summary>
    public virtual string GetDataModelFullNameWithoutScan(DataDevice device)
    {
      return ACourierFile.GetDataModelFullNameWithoutScan(device.DataModel);
    }

    //Set Courier specific flag to tell IsFolderSupported
    //method if PSL is supported in the Settings editor.
    public virtual bool IsFeatureSupported(DataFileFolder folder,
        bool isTypeSupported, bool isModelSupported)
    {
      // A folder counts as supported only when the bridge that serves it is up and both caller
      // flags are true. For example, a PSL folder with the PSL bridge down gives false even if
      // type and model are supported. The binary and DNP folders depend on the DNP flag, readout
      // on the settings flag, and unlisted folder types give false.
      switch (folder.FolderTypeId)
      {
        case DriverUtils.FileFolder.CourierSET:
        case DriverUtils.FileFolder.CourierCFG:
        case DriverUtils.FileFolder.CourierEVT:
          return this.m_bCourierBridgeState && isTypeSupported && isModelSupported ? true : false;
        case DriverUtils.FileFolder.CourierPSL:
          return this.m_bCourierPSLBridgeState && isTypeSupported && isModelSupported ? true : false;
        case DriverUtils.FileFolder.CourierMTE:
          return this.m_bCourierMTEBridgeState && isTypeSupported && isModelSupported ? true : false;

        case DriverUtils.FileFolder.BinaryCidCourier:
        case DriverUtils.FileFolder.BinaryMclCourier:
        case DriverUtils.FileFolder.BinaryPslCourier:
        case DriverUtils.FileFolder.CourierDNP:
          return this.m_bCourierDNPBridgeState && isTypeSupported && isModelSupported ? true : false;

        case DriverUtils.FileFolder.ReadoutCourier:
          return this.m_bCourierBridgeState && isTypeSupported && isModelSupported ? true : false;


      }
      return false;
    }

    /// <summary>
    /// Accepts every file and path.
    /// </summary>
    public virtual bool IsFileSupported(DataFile file, string filePath)
    {
      return true;
    }

    public virtual string[] GetSpecificExtensions(DataDevice device, FileFolderEnum type)
    {
      return null;
    }

    public virtual string GetExpectedDataModelFilename(string devicename)
    {
      return string.Empty;
    }
  }
}
