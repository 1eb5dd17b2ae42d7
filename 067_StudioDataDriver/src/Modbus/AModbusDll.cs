using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.IO;
using System.Security;
using Microsoft.Win32;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using Studio.Data.File;
using Studio.Logger;

namespace Studio.Data.Driver.Modbus
{
  /// <summary>
  /// Static modbus dll interface
  /// </summary>
  internal partial struct AModbusDll
  {
    /// <summary>
    /// The prefix is joined to every trace line written by Shut so its output can be found in the
    /// debug log.
    /// </summary>
    private const string ShutTrace = "Studio::Data::Driver::Modbus::AModbusDll::Shut(): ";
    /// <summary>
    /// The prefix is joined to every trace line written by SetDataModelsPath, including each early
    /// return.
    /// </summary>
    private const string SetDataModelsPathTrace = "Studio::Data::Driver::Modbus::AModbusDll::SetDataModelsPath(): ";

    /// <summary>
    /// These static fields start as null and stay null until their property is set or
    /// SetDataModelsPath runs.
    /// </summary>
    private static string m_strDataModelsPath;
    private static string m_strLanguage;
    private static string m_strLibrariesPath;

    /// <summary>
    /// Result codes of the managed helper functions.
    /// </summary>
    public enum Error : int
    {
      /// <summary>
      /// The methods return these as plain ints, so callers compare against the numbers and each
      /// value must stay fixed.
      /// </summary>
      OK = 0,
      /// <summary>
      /// The bridge dll was reached but ModbusInit returned a non-zero code.
      /// </summary>
      Failed = 1,
      /// <summary>
      /// Any exception other than a missing dll while calling into the bridge.
      /// </summary>
      InternalException = 2,
      /// <summary>
      /// The runtime could not load the bridge dll on the first call into it.
      /// </summary>
      DllNotFoundException = 3,
      /// <summary>
      /// The install folder could not be read from the registry, or it was empty.
      /// </summary>
      InvalidRegistryKey = 4,
      /// <summary>
      /// Returned before any registry or dll access when the language has not been set.
      /// </summary>
      InvalidParams = 5,
    }

    /// <summary>
    /// Path to the data models folder.
    /// </summary>
    public static string DataModelsPath
    {
      // Null before the first set. After any set, including null, it is never null.
      get { return m_strDataModelsPath; }
      set
      {
        // Null and empty input are both stored as an empty string, so a later IsNullOrEmpty check
        // sees the same state either way.
        m_strDataModelsPath = value;
        if (string.IsNullOrEmpty(m_strDataModelsPath))
        {
          m_strDataModelsPath = string.Empty;
        }
      }
    }

    /// <summary>
    /// Language passed to the modbus dll on initialization.
    /// </summary>
    public static string Language
    {
      // Null before the first set. After any set it is never null; an empty value still makes
      // SetDataModelsPath fail with InvalidParams.
      get { return m_strLanguage; }
      set
      {
        // Null is stored as an empty string, the same as an explicit empty value.
        m_strLanguage = value;
        if (string.IsNullOrEmpty(m_strLanguage))
        {
          m_strLanguage = string.Empty;
        }
      }
    }

    /// <summary>
    /// Path to the libraries folder.
    /// </summary>
    public static string LibrariesPath
    {
      // Null before the first set. SetDataModelsPath overwrites it with the process working
      // directory.
      get { return m_strLibrariesPath; }
      set
      {
        // Null is stored as an empty string. SetDataModelsPath then passes a null pointer to the
        // dll instead of a pointer to an empty buffer.
        m_strLibrariesPath = value;
        if (string.IsNullOrEmpty(m_strLibrariesPath))
        {
          m_strLibrariesPath = string.Empty;
        }
      }
    }

    /// <summary>
    /// Free resources created by the modbus dll and trace failures.
    /// </summary>
    public static void Shut()
    {
      // The starting value -1 is kept if the call throws, so the trace below also reports a
      // failure when an exception occurred.
      int result = -1;
      try
      {
        // This call also throws DllNotFoundException if the bridge dll was never loaded. That
        // exception is only traced here, so Shut never throws.
        result = ModbusShut();
      }
      catch (Exception ex)
      {
        Debug.WriteLine(ShutTrace + ex.Message);
      }
      // Both 0 and 1 are taken as acceptable shutdown results and are not traced. Any other value,
      // including the -1 left after an exception, is traced.
      if (0 != result && 1 != result)
      {
        Debug.WriteLine(ShutTrace + "AModbusDll::ModbusShut() failed [" + result.ToString() + "].");
      }
    }

    /// <summary>
    /// Determines the data models path from the installation folder and initializes the modbus dll.
    /// </summary>
    /// <param name="pWindow">in: main window handle passed to the modbus dll</param>
    /// <returns>a value of <see cref="Error"/></returns>
    public static unsafe int SetDataModelsPath(void* pWindow)
    {
      // The full hive path form is needed by Registry.GetValue. This reads the machine-wide key,
      // not the per-user one.
      string registryKey = "HKEY_LOCAL_MACHINE\\SOFTWARE\\Zallanex Electric\\FennoZa S1 Studio\\Modbus Data Models";
      string registryValue = "InstallDir";

      // The language is checked first, so a missing language fails without touching the registry
      // or loading the dll.
      if (string.IsNullOrEmpty(m_strLanguage))
      {
        Debug.WriteLine(SetDataModelsPathTrace + "Language is not set.");
        return (int)Error.InvalidParams;
      }

      // Registry.GetValue returns null when the key is missing and the default (empty) when the
      // value is missing. The empty check below handles both cases.
      string installDir = (string)Microsoft.Win32.Registry.GetValue(registryKey, registryValue, string.Empty);
      if (string.IsNullOrEmpty(installDir))
      {
        EventLogger.Instance.WriteError("Modbus install dir is unknown.");
        return (int)Error.InvalidRegistryKey;
      }

      // The models folder is built as installDir\MODBUS-folder\DEFAULTS-folder, using names from
      // DataModelFolders. The ModbusInit docs call this the "...\Modbus\Defaults" configuration
      // folder.
      string modelsDir = Path.Combine(installDir, DataModelFolders.MODBUS);
      // This goes through the property setter, so the field is never null after this line.
      DataModelsPath = Path.Combine(modelsDir, DataModelFolders.DEFAULTS);
      Debug.WriteLine(SetDataModelsPathTrace + "DataModelsPath: " + m_strDataModelsPath);

      // This is the process working directory at call time, not necessarily the folder of the
      // executable. Changing the working directory before this call changes where the dll looks
      // for its libraries.
      LibrariesPath = Environment.CurrentDirectory;
      Debug.WriteLine(SetDataModelsPathTrace + "Runing directory: '" + m_strLibrariesPath + "';");

      // Strings are passed as ANSI buffers on unmanaged memory. An empty path is passed as a null
      // pointer, not as an empty string.
      IntPtr baseConfigDir = string.IsNullOrEmpty(m_strDataModelsPath) ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(m_strDataModelsPath);
      // The language was already checked above, so this branch always allocates.
      IntPtr language = m_strLanguage == null ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(m_strLanguage);
      // All three buffers are allocated before the try block. Every one of them, including
      // IntPtr.Zero, is released in the finally block.
      IntPtr librariesDir = string.IsNullOrEmpty(m_strLibrariesPath) ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(m_strLibrariesPath);

      // The value stays 0 only if ModbusInit returns it. Every exception path returns before this
      // result is checked.
      int result = 0;
      try
      {
        // The buffers are freed as soon as this call returns. The native side must copy the
        // strings if it needs them later. pWindow is passed through unchanged and may be null.
        result = ModbusInit((sbyte*)baseConfigDir.ToPointer(), (sbyte*)language.ToPointer(), pWindow, (sbyte*)librariesDir.ToPointer());
      }
      catch (DllNotFoundException ex)
      {
        EventLogger.Instance.WriteError("Studio.ModbusBridge.dll not found.");
        Debug.WriteLine(SetDataModelsPathTrace + ex.Message);
        Debug.WriteLine(SetDataModelsPathTrace + "Studio.ModbusBridge.dll not found.");
        return (int)Error.DllNotFoundException;
      }
      catch (Exception ex)
      {
        Debug.WriteLine(SetDataModelsPathTrace + "AModbusDll::ModbusInit() failed. Exception occured: ");
        Debug.WriteLine(SetDataModelsPathTrace + ex.Message);
        return (int)Error.InternalException;
      }
      finally
      {
        // FreeHGlobal with IntPtr.Zero does nothing, so pointers left at zero for empty paths are
        // released without a check.
        Marshal.FreeHGlobal(baseConfigDir);
        Marshal.FreeHGlobal(language);
        Marshal.FreeHGlobal(librariesDir);
      }

      // Any non-zero native code is collapsed into Error.Failed. The native value only appears in
      // the debug trace.
      if (0 != result)
      {
        Debug.WriteLine(SetDataModelsPathTrace + "AModbusDll::ModbusInit() failed. iRes: " + result.ToString());
        return (int)Error.Failed;
      }
      return (int)Error.OK;
    }

    // Declare all imported C modbus functions in this structure (C# version)

    // static modbus dll interface functions

    /// <summary>
    /// Initialize the modbus dll. Declares the path to a configuration directory.
    /// 
    /// * Separate unmanaged function. Must be called first.
    /// * The dll entry also applies the current language setting specific for modbus entities.
    /// In case language setting is changed in the studio framework the current language for modbus models 
    /// is not changed.
    /// </summary>
    /// <param name="strBaseConfigDir">in: path to the configuration folder "...\Modbus\Defaults"</param>
    /// <param name="strResLanguage">in:  Language to be applied.</param>
    /// <param name="mainWindow">in: main window handle, may be NULL</param>
    /// <param name="strLibrariesDir">in: Path to MODBUS00002.EQLIB ... </param>
    /// <returns>0:OK, !0:Failed</returns>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusInit(
           sbyte* strBaseConfigDir,
           sbyte* strResLanguage,
           void* mainWindow,
           sbyte* strLibrariesDir);

    /// <summary>
    /// Takes a null-terminated ANSI language string. ModbusInit already applies a language at
    /// start-up.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusSetLanguage(
           sbyte* strResLanguage);

    /// <summary>
    /// Takes a null-terminated ANSI language string for the libraries, separate from the resource
    /// language set by ModbusSetLanguage.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusSetLibraryLang(
           sbyte* strLibraryLanguage);

    /// <summary>
    /// Free resources created by the modbus dll.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusShut();

    //-----------------------------------------------------------------------------------------------------
    // settings file related. see 'ASettings'!!!

    /// <summary>
    /// Retreive comment string from settings file header.
    /// If fileName is given load from file otherwise retreive from actual settings file. 
    /// The returned value must be used as string[] until the next call into the model!
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusGetUserCommentInFile(
           sbyte* fileName);

    //-----------------------------------------------------------------------------------------------------
    // device list iterator related. see 'AModbusDeviceIterator'!!!

    /// <summary>
    /// Create a device list iterator. The iterator is created by copying the internal device list.
    /// The list only contains devices which are supposed to be present in the system at the initialization time.
    /// Removing or inserting converters via plug & play, does not refresh the device list !!!
    /// </summary>
    /// <param name="iterSink">out: a device list iterator</param>
    /// <returns>0:OK, !0:Failed</returns>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceIterCreate(
           ModbusDeviceIterator** iterSink);

    /// <summary>
    /// Set the iterator to the first device in the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceIterToFirst(
           ModbusDeviceIterator* devIter);

    /// <summary>
    /// Set the iterator to the next device in the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceIterNext(
           ModbusDeviceIterator* devIter);

    /// <summary>
    /// Returns non-zero if iterator is set to the end the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceIterAtEnd(
           ModbusDeviceIterator* devIter);

    /// <summary>
    /// Destroy the device list iterator.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceIterDestroy(
           ModbusDeviceIterator* devIter);

    /// <summary>
    /// Returns a copy of the device list iterator.
    /// Set the iterator to the same device in the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceIterCopy(
           ModbusDeviceIterator* devIter,
           ModbusDeviceIterator** copySink);

    /// <summary>
    /// Create a device list iterator, and set the list iterator by device name.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceFindByName(
           sbyte* devName,
           ModbusDeviceIterator** iterSink);

    /// <summary>
    /// Returns empty string if iterator is at the end of the device list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusDeviceIterGetName(
           ModbusDeviceIterator* devIter);
    /// <summary>
    /// Returns empty string if iterator is at the end of the device list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusDeviceIterGetDesc(
           ModbusDeviceIterator* devIter);

    //-----------------------------------------------------------------------------------------------------
    // model list iterator related. see 'AModbusModelIterator'!!!

    /// <summary>
    /// Create a model list iterator. The iterator is created by copying the model list from the device iterator.
    /// </summary>
    /// <param name="devIter">in: iterator in this device list to be copied</param>
    /// <param name="iterSink">out: a model list iterator</param>
    /// <returns>0:OK, !0:Failed</returns>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusModelIterCreate(
           ModbusDeviceIterator* devIter,
           ModbusModelIterator** iterSink);

    /// <summary>
    /// Set the iterator to the first model in the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusModelIterToFirst(
           ModbusModelIterator* modIter);

    /// <summary>
    /// Set the iterator to the next model in the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusModelIterNext(
           ModbusModelIterator* modIter);

    /// <summary>
    /// Returns non-zero if iterator is set to the end the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusModelIterAtEnd(
           ModbusModelIterator* modIter);

    /// <summary>
    /// Destroy the model list iterator.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusModelIterDestroy(
           ModbusModelIterator* modIter);

    /// <summary>
    /// Returns a copy of the model list iterator.
    /// Set the iterator to the same model in the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusModelIterCopy(
           ModbusModelIterator* devIter,
           ModbusModelIterator** copySink);

    /// <summary>
    /// Returns empty string if iterator is at the end of the model list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusModelIterGetName(
           ModbusModelIterator* modIter);
    /// <summary>
    /// Returns empty string if iterator is at the end of the model list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusModelIterGetId(
           ModbusModelIterator* modIter);

    /// <summary>
    /// Create a model list iterator, and set the list iterator by model name.
    /// The device in the device list iterator must be set up to be sure the
    /// model belongs to the exact device.
    /// </summary>
    /// <param name="devIter">in: iterator device to be set do create a model list for</param>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusModelFindByName(
           sbyte* modName,
           ModbusDeviceIterator* devIter,
           ModbusModelIterator** iterSink);

    //-----------------------------------------------------------------------------------------------------
    // settings file related. see 'ASettings'!!!

    /// <summary>
    /// Create a new settings file for the given model.
    /// UserComment must immediately set by ModbusSettingsSetUserComment.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusSettingsCreate(
           sbyte* deviceName,
           sbyte* modelName,
           int* dataId);

    /// <summary>
    /// Path to the Template File for the specified device and model.
    /// This path can be used to load the settings from file.
    /// 
    /// * The returned value must be used as string[] until the next call into the model!
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte * ModbusGetSettingsTemplateFile(
           sbyte* deviceName,
           sbyte* modelName);

    /// <summary>
    /// Load settings from file. Parameter 'strDirNamesWildCards' is used in the following manner:
    /// 
    /// 1. If strFileName is a absolute path:
    ///    a) it is assumed that this is the name of a settings file. DirNamesWildCards is
    ///    ignored.
    /// 2. The current directory is {current}:
    ///    a) modeName for '10.11' returns the either this path or a wildcarded names:
    ///    b) {current}/10.11
    ///    c) {current}/1*.11
    /// 3. Return the model id from the settings file. If this id does not match any available model-file (Id), the load fails.
    ///    In this case, ModbusResultCode code will be UiresProtErrSettingsFileNoMatch.
    /// 4. If 'langName' specifies a valid language string load this language files for the
    ///    current settings. If it is sets to '' load the info for the default language. If it is 
    ///    sets to 'NULL' do not change the language info!
    /// </summary>
    /// <param name="strFileName">in: file name of the settings file</param>
    /// <param name="dataId">out: data id corresponding to the settings</param>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusSettingsLoad(
           sbyte* strFileName,
           int* dataId,
           sbyte* langName);

    /// <summary>
    /// Store settings file.
    /// Note that the stored settings file is always in text format.
    /// </summary>
    /// <param name="strFileName">in: file name of the settings file</param>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusSettingsSave(
           int dataId,
           sbyte* strFileName);

    /// <summary>
    /// Destroy settings represented by data id.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusSettingsDestroy(
           int dataId);

    /// <summary>
    /// Returns the device name corresponding to the settings.
    /// 
    /// * The returned value must be used as string[] until the next call into the model!
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusSettingsGetDeviceName(
           int dataId);
    /// <summary>
    /// Returns the model name corresponding to the settings.
    /// 
    /// * The returned value must be used as string[] until the next call into the model!
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusSettingsGetModelName(
           int dataId);

    //-----------------------------------------------------------------------------------------------------
    // settings functions related to the comment sections of the settings file

    /// <summary>
    /// Retreive user comment from the standard comment.
    /// 
    /// * The returned value must be used as string[] until the next call into the model!
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusSettingsGetUserComment(
           int dataId);
    /// <summary>
    /// Set user comment from the standard comment.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusSettingsSetUserComment(
           int dataId,
           sbyte* userComment);

    //-----------------------------------------------------------------------------------------------------
    // menu iterator related. see 'AModbusMenuIterator'!!!

    /// <summary>
    /// Create a menu iterator by iterating settings.
    /// The iterator is created by copying the menu tree from settings.
    /// </summary>
    /// <param name="iterSink">out: a menu iterator</param>
    /// <returns>0:OK, !0:Failed</returns>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuIterCreateRoot(
           int dataId,
           ModbusMenuIterator** iterSink);

    /// <summary>
    /// Set the iterator to the first option in the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuIterToFirst(
           ModbusMenuIterator* menuIter);

    /// <summary>
    /// Returns non-zero if iterator is set to the end the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuIterAtEnd(
           ModbusMenuIterator* menuIter);

    /// <summary>
    /// Set the iterator to the next option in the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuIterNext(
           ModbusMenuIterator* menuIter);

    /// <summary>
    /// Destroy the option list iterator.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuIterDestroy(
           ModbusMenuIterator* menuIter);

    /// <summary>
    /// Returns the Menu (text).
    /// 
    /// * The returned value must be used as string[] until the next call into the model!
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusMenuGetIterOptionText(
           ModbusMenuIterator* menuIter);

    /// <summary>
    /// Returns an iterator depending on option iterator.
    /// Allocate memory for sub iterator. Initialize sub iterator.
    /// Return sub iterator.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCreateSubiter(
           ModbusMenuIterator* parentIter,
           ModbusMenuIterator** iterSink);
    /// <summary>
    /// Returns a cell iterator depending on option iterator.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCreateCellIter(
           ModbusMenuIterator* menuIter,
           ModbusMenuCellIterator** iterSink);

    /// <summary>
    /// Transforms a options iterator to a menu identifier which it describes using the pointer of the iterator.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuGetIterIdent(
           ModbusMenuIterator* menuIter,
           int* menuIdSink);

    /// <summary>
    /// Creates a new options iterator which represents the menu specified by a given identifier.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuIterByIdent(
           int dataId,
           int menuId,
           ModbusMenuIterator** iterSink);

    //-----------------------------------------------------------------------------------------------------

    /// <summary>
    /// Set the iterator to the first cell in the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCellIterToFirst(
           ModbusMenuCellIterator* cellIter);
    /// <summary>
    /// Returns non-zero if iterator is set to the end the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCellIterAtEnd(
           ModbusMenuCellIterator* cellIter);
    /// <summary>
    /// Set the iterator to the next cell in the list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCellIterNext(
           ModbusMenuCellIterator* cellIter);
    /// <summary>
    /// Destroy the cell list iterator.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCellIterDestroy(
           ModbusMenuCellIterator* cellIter);
    /// <summary>
    /// Returns the text corresponding to the cell.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusMenuCellIterGetText(
           ModbusMenuCellIterator* cellIter);
    /// <summary>
    /// Returns the formatted value corresponding to the cell.
    /// 
    /// * The returned value must be used as string[] until the next call into the model!
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusMenuCellIterGetFormatedValue(
           ModbusMenuCellIterator* cellIter);
    /// <summary>
    /// Returns a description of the cell in the sink.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCellIterGetDescription(
           ModbusMenuCellIterator* cellIter,
           ModbusMenuCellDescription* descSink);

    /// <summary>
    /// If cell supports modification the setting is modified by calling cell specific user interface.
    /// This functions waits for result.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCellIterEdit(
           ModbusMenuCellIterator* cellIter);

    /// <summary>
    /// Returns the cell identifier of the cell the iterator represents.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCellIterGetIdent(
           ModbusMenuCellIterator* cellIter,
           int* cellIdSink);

    /// <summary>
    /// Returns a options iterator which represents the cell belonging to the given numerical identifier.
    /// If cell identifier is not found, return corresponding result code.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCellIterByIdent(
           int dataId,
           int cellId,
           ModbusMenuCellIterator** iterSink);

    //-----------------------------------------------------------------------------------------------------

    /// <summary>
    /// The value of the given cell is retreived in its unmanaged form. This includes especially translation name to id for enumerations.
    /// The 'isValid' field tells wether the values returned are valid.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCellIterGetValueStruct(
           ModbusMenuCellIterator* cellIter,
           ModbusMenuCellValue* valueSink);

    /// <summary>
    /// The value of the given cell is set at its unmanaged form. This includes especially translation id to name for enumerations.
    /// The 'isValid' field tells wether the values returned are valid.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusMenuCellIterSetValueStruct(
           ModbusMenuCellIterator* cellIter,
           ModbusMenuCellValue* value);

    /// <summary>
    /// Destroys a given cells value struct. All additional memory used to represent this array will also be released.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern void ModbusMenuCellDestroyValueStruct(
           ModbusMenuCellValue* valueSink);

    //-----------------------------------------------------------------------------------------------------
    // events

    /// <summary>
    /// Load events from file.
    /// 
    /// * The caller is responsible to call ModbusEventsDestroy to clean up the memory instance.
    /// </summary>
    /// <remarks>The function does not require a call to ModbusSettingsSetDevice() to be performed.</remarks>
    /// <param name="eventId">out: the events id</param>
    /// <returns>ModbusResultCode::UiresNoErr (0) for successful; Otherwise failed.</returns>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusEventsLoad(
           sbyte* strFileName,
           int* eventId);
    /// <summary>
    /// Destroy the events.
    /// </summary>
    /// <remarks>The function does not require a call to ModbusSettingsSetDevice() to be performed.</remarks>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusEventsDestroy(
           int eventId);

    /// <summary>
    /// Returns a description of the events.
    /// </summary>
    /// <remarks>The function does not require a call to ModbusSettingsSetDevice() to be performed.</remarks>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusEventsGetDesc(
           int eventsId,
           ModbusEventsDescription* descSink);

    /// <summary>
    /// Returns a description of an event.
    /// </summary>
    /// <remarks>The function does not require a call to ModbusSettingsSetDevice() to be performed.</remarks>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusEventsGetItemDescAt(
           int eventsId,
           uint index,
           ModbusEventsItemDescription* descSink);

    /// <summary>
    /// Accesses the line of an event.
    ///
    /// * The returned value must be used as string[] until the next call into the model!
    /// </summary>
    /// <remarks>The function does not require a call to ModbusSettingsSetDevice() to be performed.</remarks>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusEventsGetItemLineAt(
           int eventsId,
           uint eventIndex,
           uint lineIndex);


    //-----------------------------------------------------------------------------------------------------
    // disturbance records

    /// <summary>
    /// Load a disturbance record list from file.
    /// 
    /// * The caller is responsible to call ModbusDRListDestroy to clean up the memory instance.
    /// </summary>                             
    /// <remarks>The function does not require a call to ModbusSettingsSetDevice() to be performed.</remarks>
    /// <param name="drLstId">out: the disturbance record list id</param>
    /// <returns>ModbusResultCode::UiresNoErr (0) for successful; Otherwise failed.</returns>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDRListLoad(
           sbyte* strFileName,
           int* drLstId);

    /// <summary>
    /// Destroy a disturbance record list.
    /// </summary>                            
    /// <remarks>The function does not require a call to ModbusSettingsSetDevice() to be performed.</remarks>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusDRListDestroy(
           int drLstId);

    /// <summary>
    /// Remarks: The function does not require a call to ModbusSettingsSetDevice() to be performed.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern unsafe int ModbusDRListGetDesc(
           int drLstId,
           ModbusDRListDescription* descSink);

    /// <summary>
    /// Remarks: The function does not require a call to ModbusSettingsSetDevice() to be performed.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDRListGetRecordDescAt(
           int drLstId,
           uint index,
           ModbusDRecordDescription* descSink);


    //-----------------------------------------------------------------------------------------------------
    // ModbusDevice

    /// <summary>
    /// Connection to FennoZa required parameters
    /// Remarks: The function does not require a call to ModbusSettingsSetDevice() to be performed.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusConnSetParams(
           ModbusConnParameters* connParams);
    
    /// <summary>
    /// Fills the caller-supplied struct; the counterpart of ModbusConnSetParams above. The struct
    /// layout must match the native one.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusConnGetParams(
           ModbusConnParameters* paramSink);

    /// <summary>
    /// Remarks: The function does not require a call to ModbusSettingsSetDevice() to be performed.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusConnIsConnectionValid();

    /// <summary>
    /// Remarks: The function does not require a call to ModbusSettingsSetDevice() to be performed.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceConnect(
           ModbusProgressDesc* progDesc);
    /// <summary>
    /// Remarks: The function does not require a call to ModbusSettingsSetDevice() to be performed.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusDeviceDisconnect();

    /// <summary>
    /// Remarks: This is the equipment name in current language
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusDeviceGetDeviceName();
    /// <summary>
    /// Remarks: This is the equipment name in current language
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusDeviceGetModelName();
    /// <summary>
    /// This assumes an equipment is connected. If not returns device and model name as empty strings.
    /// Remarks: This is the equipment name in current language
    /// Remarks: The function does not require a call to ModbusSettingsSetDevice() to be performed.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceGetNamesCombine(
           sbyte** devNameSink,
           sbyte** modelNameSink,
           int* modelId,
           ModbusProgressDesc* progDesc);

    /// <summary>
    /// Extract a settings cell from FennoZa. 
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceExtractSettingsCell(
           int* dataId, int cellAddress,
              ModbusMenuCellValue* aValueSink);

    /// <summary>
    /// Extract settings from FennoZa. 
    /// Callers have to construct a suitable settings file name, e.g. so that it points to the correct settings directory.
    /// Callers have to use ModbusSettingsLoad or any equivalent method to make the file loaded into memory!
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceExtractSettings(
           int* dataId,
           ModbusProgressDesc* progDesc,
           ModbusBool.EnumType exchangeBlockOfSettings);

    /// <summary>
    /// Extract settings from FennoZa. The device object is aware of the file name and location.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceExtractSettings_FromOpened(
           int* dataId,
           ModbusProgressDesc* progDesc,
           ModbusBool.EnumType extractBlockOfSettings);

    /// <summary>
    /// Export (loaded) settings to FennoZa. Use ModbusSettingsLoad to load a settings from file 
    /// or use other means to create a settings instance of what ever kind.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceExportSettings(
           int dataId,
           ModbusProgressDesc* progDesc,
           ModbusBool.EnumType exchangeBlockOfSettings);

    /// <summary>
    /// Extract events from FennoZa. 
    /// Callers have to construct a suitable events file name, e.g. so that it points to the correct events directory.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceExtractEvents(
           sbyte* strFileName,
           ModbusProgressDesc* progDesc);

    /// <summary>
    /// Extract the disturbance record list from FennoZa. 
    /// Callers have to construct a suitable file name, e.g. so that it points to the correct directory.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceExtractDRList(
           sbyte* strFileName,
           ModbusProgressDesc* progDesc);

    /// <summary>
    /// Extract disturbance records from FennoZa.
    /// Callers have to construct a suitable disturbance record file name, e.g. so that it points to the correct settings directory.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceExtractDRecordAt(
           uint recordIndex,
           sbyte* intoFileName,
           ModbusProgressDesc* progDesc);

    /// <summary>
    /// Set device's time/date. 
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceSetDateTime(
           tm* devTime,
           ModbusProgressDesc* progDesc);
    /// <summary>
    /// Set device's password. 
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceSetPassword(
           sbyte* passwd,
           ModbusProgressDesc* progDesc);
    /// <summary>
    /// Set device's Modbus addsress. 
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceSetAddress(
           uint devAddr,
           ModbusProgressDesc* progDesc);

    /// <summary>
    /// Returns a description of all groups in the command list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusCommandGetGroupListDesc(
           ModbusCommandGroupListDesc* descSink,
           ModbusProgressDesc* progDesc);

    /// <summary>
    /// Returns a description of all cells within a group in the command list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusCommandGetGroupDesc(
           uint groupIndex,
           ModbusCommandGroupDesc* descSink,
           ModbusProgressDesc* progDesc);

    /// <summary>
    /// Returns a description of an entry within a group in the command list.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusCommandGetDesc(
           uint cmdIndex, uint groupIndex,
           ModbusCommandDesc* descSink,
           ModbusProgressDesc* progDesc);

    /// <summary>
    /// Executes a command.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusCommandExecute(
           int commandId,
           ModbusProgressDesc* progDesc);

    /// <summary>
    /// Sets the global model id. ModbusResetModelId below switches it back to automatic detection.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusInitModelId(
           int modelId);

    /// <summary>
    /// Reset the global model id setting to atomatic detection.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusResetModelId();

    /// <summary>
    /// Takes a ModbusBool value, not a C# bool, so the argument is passed with the native boolean
    /// size.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusSetReleaseModbusDlls(
           ModbusBool.EnumType value);

    /// <summary>
    /// Per the ModbusEquipmentLanguagesLoad docs, this must be called before equipment languages
    /// are loaded.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusLoadLibraries(
           ModbusProgressDesc* progDesc);

    /// <summary>
    /// The counterpart of ModbusLoadLibraries. It reports progress through the same kind of
    /// descriptor.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusUnLoadLibraries(
           ModbusProgressDesc* progDesc);


    /// <returns>zero if successful</returns>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusDeviceConnectToEquipment(
           ModbusProgressDesc* progDesc);
    /// <returns>zero if successful</returns>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusDeviceDisconnectFromEquipment();

    /// <summary>
    /// Set handler to convert the settings file.
    /// </summary>
    /// <remarks>The function does not require a call to ModbusSettingsSetDevice() to be performed.</remarks>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusSetOnConvertSettingsFile();

    /// <summary>
    /// Ask whether the given model supports events.
    /// 
    /// Remarks: The function does not require a call to ModbusSettingsSetDevice() to be performed.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusCheckEventsSupport(
           int modelId);

    /// <summary>
    /// Ask whether the given model supports disturbance records.
    /// 
    /// Remarks: The function does not require a call to ModbusSettingsSetDevice() to be performed.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusCheckDRsSupport(
           int modelId);

    /// <summary>
    /// Iterate within measures cells.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusGetFirstOrNextMeasureCell(
           ModbusMeasureCell** ppCell,
           ModbusBool.EnumType mbFirst);

    /// <summary>
    /// Refreshes the measurement values that are read through the measure cell functions below.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public static extern int ModbusReadMeasures();

    /// <summary>
    /// Returns cell value as a string
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusGetMeasureCellValueAsString(
            ModbusMeasureCell* pCell);

    /// <summary>
    /// Returns cell name as a string
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusGetMeasureCellName(
            ModbusMeasureCell* pCell);

    /// <summary>
    /// Returns an int flag for the given measure cell, which is obtained from
    /// ModbusGetFirstOrNextMeasureCell.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusIsMeasureCellModified(
            ModbusMeasureCell* pCell);

    /// <summary>
    /// Load the languages available for the given device and model.
    /// Call ModbusLoadLibraries() before.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusEquipmentLanguagesLoad(
           sbyte* devName,
           sbyte* modName);

    /// <summary>
    /// Returns one loaded language per index, after ModbusEquipmentLanguagesLoad. The returned
    /// string belongs to the dll.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern sbyte* ModbusEquipmentLanguagesGet(int idx);

    /// <summary>
    /// Marks one cell of the settings identified by dataId; ModbusSetting_ForceExchange_Reset below
    /// undoes it.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusSetting_ForceExchange_Set(
           int dataId,
           int cellId);

    /// <summary>
    /// Clears the mark set by ModbusSetting_ForceExchange_Set for the same dataId and cellId.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusSetting_ForceExchange_Reset(
           int dataId,
           int cellId);

    /// <summary>
    /// Writes the settings identified by dataId to dstFileName for a compatible model. The model is
    /// chosen by the index from ModbusConvertModelsNextItem.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusConvertSettingsFile(
           int dataId,
           int compatibleModelIdx,
           sbyte* dstFileName);

    /// <summary>
    /// Iterates over compatible models. Pass the ModbusBool true value for getFirst to restart, and
    /// false to advance.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusConvertModelsNextItem(
           int dataId,
           ModbusConvertModelItem* modelItem,
           ModbusBool.EnumType getFirst);

    /// <summary>
    /// Copies one parameter group to another within the same settings. The ModbusBool out value
    /// reports whether any setting changed.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusCopyParameterGroup(
           int dataId,
           int iGroupFrom,
           int iGroupTo,
           ModbusBool.EnumType* bSettingModified);             /* out */

    /// <summary>
    /// Writes the number of parameter groups into iGroupAmount. This gives the valid range for the
    /// group indexes in ModbusCopyParameterGroup.
    /// </summary>
    [DllImport("Studio.ModbusBridge.dll", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.ForwardRef)]
    public unsafe static extern int ModbusCopyParameterGroupAmount(
           int dataId,
           int* iGroupAmount);
  }
}
