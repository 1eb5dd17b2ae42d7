/*
 * Locates an ISaGRAF installation from a user-chosen path, checks its license log, and drives the
 * Acp.exe workbench to build, clean, open or import/export solutions. The constructor resolves
 * Acp.exe and the Mlge package file. Only when both exist does it read the Mlge key and scan the
 * license log, and IsFilesAvailable gates every build entry point. Builds start Acp.exe hidden and
 * block until it exits. Meanwhile a one-shot timer in processQueue can report a slow process
 * through the caller's inactivity callback, and a cancel token can kill it. The add-in files are
 * copied into the PackagesToLoad folder with an elevated cmd copy.
 */
using VelraBex.Common;
using VelraBex.Common.Common.Extensions;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Common;
using VelraBex.Infrastructure.Consts;
using VelraBex.Infrastructure.Enums;
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Text;
using System.Threading;

namespace DataModel.ISaGRAF.Models
{
  public class ISaGRAFInstance
  {
    public static string ExtensionAddinFile = "IsagrafAutomatedImportExportAddin.AddIn";
    public static string ExtensionDll = "IsagrafAutomatedImportExportAddin.dll";
    private const string defaultIsagrafFileName = "Acp.exe";
    private const string PackagesToLoadFolder = "PackagesToLoad";
    private const string LicensingLogCreated = "ISaGRAF Licensing Log created.";
    private const string LicenseNotDemo = "IsDemo=False";
    private const string LicenseNotExpired = "IsExpired=False";
    private const string LicenseNeverExpired = "ExpireMode=N";
    private const string LicenseExpireDate = "ExpireDate=";
    private const string MlgeFileSystemPortFile = "ISaGRAF.Workbench.Mlge.FullVSPackage.pkgdef";
    private const string Isagraf5LicenseLog = "ISaGRAF.ISaGRAF5.Licensing.log";
    private readonly string acpFolderPath;
    private readonly string mlgeFileSystemPortPath;

    /// <summary>
    /// Extension name to use when compiling a project with an isagraf addin.
    /// </summary>
    public const string ExtensionName = "IsagrafAutomatedImportExportAddin";
    /// <summary>
    /// Sixty seconds, used once per process: the timer period is Timeout.Infinite, so the
    /// inactivity callback can fire at most once per build.
    /// </summary>
    private const int EstimatedBuildTimeout = 60000;
    /// <summary>
    /// Maps each running Acp process to its timeout timer and inactivity callback; it is touched
    /// both by the waiting thread and by timer threads, so removal goes through TryRemove to let
    /// only one side dispose an entry.
    /// </summary>
    private readonly ConcurrentDictionary<Process, TimerInactiveObj> processQueue = new ConcurrentDictionary<Process, TimerInactiveObj>();

    /// <summary>
    /// The chosen path only supplies a folder: it may point at Acp.exe itself or at any other file
    /// in the install folder.
    /// </summary>
    public ISaGRAFInstance(string chosenPath)
    {
      acpFolderPath = System.IO.Path.GetDirectoryName(chosenPath);
      if (Directory.Exists(acpFolderPath))
      {
        AcpProgramPath = SeekAcpFile(chosenPath);
        mlgeFileSystemPortPath = SeekMlgeFile();

        if (File.Exists(mlgeFileSystemPortPath) && File.Exists(AcpProgramPath))
        {
          // License and Mlge key are read only when both files exist; otherwise IsCam5Registered
          // stays false and MlgeKey stays null.
          IsFilesAvailable = true;
          SeekForMlgeKey();
          CheckLicense();
        }
      }
    }



    public string AcpProgramPath { get; }

    public bool IsFilesAvailable { get; }

    public bool IsCam5Registered { get; private set; }
    /// <summary>
    /// IsLicensed mirrors IsCam5Registered, so it is only true after the constructor found the
    /// files and a qualifying log line.
    /// </summary>
    public bool IsLicensed => IsCam5Registered;

    public string MlgeKey { get; private set; }

    #region License

    private void CheckLicense()
    {
      // The license log is searched under %LOCALAPPDATA%\ISaGRAF; if that folder is missing the
      // instance counts as unlicensed.
      var localAppDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ISaGRAF");

      if (Directory.Exists(localAppDataPath))
      {
        IsCam5Registered = RegistrationOccured(Isagraf5LicenseLog, localAppDataPath);
      }
    }

    /// <summary>
    /// Reads the first log file found by name and walks it backwards from the last line, because
    /// the newest session sits at the end. Any exception, including a malformed date, is logged and
    /// yields false.
    /// </summary>
    private bool RegistrationOccured(string logFileName, string isagrafTempDir)
    {
      var registered = false;

      try
      {
        var licenseLogFile = FileHelper.GetFileList(logFileName, isagrafTempDir).FirstOrDefault();

        if (string.IsNullOrEmpty(licenseLogFile))
        {
          return false;
        }

        var allLines = File.ReadLines(licenseLogFile).ToArray();

        if (allLines.Length == 0)
        {
          return false;
        }

        var idx = allLines.Length - 1;
        string licenseLine = null;

        //check first from down
        do
        {
          // The loop condition is tested after the line is handled, so the "Licensing Log created"
          // line itself is still checked before the scan stops. Earlier sessions are never
          // consulted.
          licenseLine = allLines[idx--];

          if (!licenseLine.Contains(LicenseNotDemo) || !licenseLine.Contains(LicenseNotExpired))
          {
            continue;
          }

          //is full license isnt expired? if yes, good news. 
          if (!licenseLine.Contains(LicenseNeverExpired) //license isnt expired
              && !CheckExpirationDate(licenseLine)) //check expiration date
          {
            continue;
          }

          // A line counts only when it holds both IsDemo=False and IsExpired=False, plus either
          // ExpireMode=N or an ExpireDate that has not passed.
          registered = true;
          break;

        } while (idx >= 0 && !licenseLine.Contains(LicensingLogCreated)); //till begin this open session

      }
      catch (Exception e)
      {
        EPLogger.Current.Warn(LogPrefix.RBEN, "ISaGRAFInstance.RegistrationOccured License " + logFileName +
                                              " registered entry could not be found", e);
      }

      return registered;
    }

    /// <summary>
    /// Takes the ten characters after "ExpireDate=" as month/day/year. For "09/02/2019" it builds
    /// DateTime(2019, 9, 2, 23, 59, 59), so the license stays valid through the whole of that day.
    /// </summary>
    private bool CheckExpirationDate(string line)
    {
      //example:ExpireDate=09/02/2019
      var idx = line.IndexOf(LicenseExpireDate) + LicenseExpireDate.Length;
      var datePart = line.Substring(idx, 10);
      var day = int.Parse(datePart.Substring(6));//2019
      var month = int.Parse(datePart.Substring(0, 2));
      var year = int.Parse(datePart.Substring(3, 2)); //after 01/01/01 is true in acp
      var expirationDate = new DateTime(day, month, year, 23, 59, 59);
      return DateTime.Now <= expirationDate;
    }
    #endregion

    /// <summary>
    /// Seeks for the ISaGRAF mlge register key in registry PackagesToLoad folder
    /// </summary>
    private void SeekForMlgeKey()
    {
      /* Line example expected
          "5.5":"{2AB468E1-D7AD-4F31-820E-39D5F07302A5}"
          0: {"5.5":{
          1: "RootFolder":"%CSIDL_PERSONAL%\ISaGRAF WorkBench\Projects\5.5",
          2:"SystemPortFile":"%PackageFolder%\PackagesToLoad\ISaGRAF.Workbench.Mlge.FullVSPackage.pkgdef",
          3:"StartSystemPort":"false",
          4:"LowLevelLAN":"false",
          5:"TCPDelay":"0",
          6:"SocketPort":"0",
          7:"UDPDelay":"0",
          8:"SyncUDPDelay":"0",
          9:"MaxRetries":"0",
          10:"SyncTimeout":"0",
          11:"SyncReplyTimeout":"0",
          12:"SyncCheckDelay":"0",
          13:"SyncMaxCheckTime":"0",
          14:"PingTimeout":"0"}"
      */
      try
      {
        if (File.Exists(mlgeFileSystemPortPath))
        {
          var line = File.ReadLines(mlgeFileSystemPortPath).First();
          var idx = line.IndexOf('{') + 1;
          // Keeps the text between the first '{' and the last '}' of the first line; for the
          // sample line above that is the GUID text inside the braces.
          MlgeKey = line.Substring(idx, line.LastIndexOf('}') - idx);
        }
      }
      catch (Exception e)
      {
        EPLogger.Current.Warn(LogPrefix.RBEN, "ISaGRAFInstance.SeekForMlgeKey ISaGRAF Mlge key could not be found", e);
      }
      finally
      {
        // After a failed or empty read a fresh random GUID is used, so once this runs MlgeKey is
        // never null or empty.
        if (string.IsNullOrEmpty(MlgeKey))
        {
          MlgeKey = Guid.NewGuid().ToString();
        }
      }
    }

    /// <summary>
    /// Installs extension if the extension files dont exists //Copies isagraf automation extension to isagraf packages folder
    /// </summary>
    public void InstallAutomationExtension()
    {
      try
      {
        // Copying is skipped as soon as the DLL is present in PackagesToLoad; the .AddIn file is
        // not checked.
        if (!CheckExtensionFilesExists())
        {
          CopyIsagrafAutomationExtension();
        }
      }
      catch (Exception e)
      {
        EPLogger.Current.Warn(LogPrefix.RBEN, "ISaGRAFInstance.SeekForMlgeKey ISaGRAF Mlge key could not be found", e);
      }
    }

    public bool CheckExtensionFilesExists()
    {
      try
      {
        // Any exception from path building, such as invalid characters, is treated as "not
        // installed".
        return File.Exists(Path.Combine(acpFolderPath, PackagesToLoadFolder, ExtensionDll));
      }
      catch
      {
        // no action
      }
      return false;
    }

    public bool CheckPackagesToLoadWritePermissions()
    {
      // Checks write rights on PackagesToLoad next to the resolved Acp.exe, the same folder
      // CopyIsagrafAutomationExtension writes to.
      return
        FileHelper.UserHasPermission(Path.Combine(Path.GetDirectoryName(AcpProgramPath), PackagesToLoadFolder),
          FileSystemRights.WriteData, null, null);
    }

    private string SeekAcpFile(string userChosen)
    {
      string acpPath = null;

      // The file name must equal "Acp.exe" exactly, case included; otherwise the chosen folder is
      // searched and the first match is taken.
      if (File.Exists(userChosen) && Path.GetFileName(userChosen) == defaultIsagrafFileName)
      {
        acpPath = userChosen;
      }
      else
      {
        var possibleAcpFiles = FileHelper.GetFileList(defaultIsagrafFileName, acpFolderPath);
        if (possibleAcpFiles.Any())
        {
          acpPath = possibleAcpFiles.First();
        }
      }

      return acpPath;
    }

    private string SeekMlgeFile()
    {
      // Prefers the package file in PackagesToLoad and falls back to the first match found under
      // the Acp folder.
      var defaultMlgePath = System.IO.Path.Combine(acpFolderPath, PackagesToLoadFolder, MlgeFileSystemPortFile);

      string mlgePath = null;
      if (File.Exists(defaultMlgePath))
      {
        mlgePath = defaultMlgePath;
      }
      else
      {
        var possibleMlgeFiles = FileHelper.GetFileList(MlgeFileSystemPortFile, acpFolderPath);
        if (possibleMlgeFiles.Any())
        {
          mlgePath = possibleMlgeFiles.First();
        }
      }

      return mlgePath;
    }

    /// <summary>
    /// For build we only use acp command
    /// </summary>
    public bool RunBuild(ISaGRAFSolution solution, Action<Process> inactiveEvent = null, SafeTokenSource cancelToken = null)
    {
      // The warning also reports IsLicensed and solution.IsValid, but only file availability and
      // cancellation decide the early return.
      if (!IsFilesAvailable || cancelToken?.IsCancellationRequested == true)
      {
        EPLogger.Current.Warn(LogPrefix.RBEN, $"{nameof(ISaGRAFInstance)}.{nameof(RunBuild)} ISaGRAF solution could not be build = IsFilesAvailable:{IsFilesAvailable} | IsLicensed:{IsLicensed} | solution.IsValid:{solution.IsValid}");
        return false;
      }

      try
      {
        var compileResult = RunCommand(solution, "/build", inactiveEvent, cancelToken);

        // RebuildConfig runs even if the command failed, so the solution state is refreshed from
        // disk before it is judged.
        var config = solution.RebuildConfig();
        // RunCommand resets AcpError to false, so here it only turns true when the build left no
        // compile result.
        if (!solution.IsCompiled)
        {
          solution.AcpError = true;
        }

        return (!solution.AcpError && compileResult && config);
      }
      catch (Exception e)
      {
        EPLogger.Current.Warn(LogPrefix.RBEN, "ISaGRAFInstance.RunBuild ISaGRAF solution could not be build", e);
      }

      return false;
    }

    /// <summary>
    /// Starts the workbench in a visible window and blocks until the user closes it; without a path
    /// Acp.exe opens with no solution.
    /// </summary>
    public void OpenSolution(string path)
    {
      Process process = new Process();
      ProcessStartInfo startInfo = new ProcessStartInfo(AcpProgramPath);
      startInfo.WindowStyle = ProcessWindowStyle.Normal;
      startInfo.UseShellExecute = false;
      if (!string.IsNullOrEmpty(path))
      {
        var sol = new ISaGRAFSolution(this, path);
        startInfo.Arguments = $"/mdi \"{sol.SolutionFilePath}\"";
      }
      process.StartInfo = startInfo;
      process.Start();
      process.WaitForExit();
    }

    public bool CleanAndBuild(ISaGRAFSolution solution, Action<Process> inactiveEvent = null, SafeTokenSource cancelToken = null)
    {
      if (!IsFilesAvailable || cancelToken?.IsCancellationRequested == true)
      {
        EPLogger.Current.Warn(LogPrefix.RBEN, $"{nameof(ISaGRAFInstance)}.{nameof(RunBuild)} ISaGRAF solution could not be build = IsFilesAvailable:{IsFilesAvailable} | IsLicensed:{IsLicensed} | solution.IsValid:{solution.IsValid}");
        return false;
      }

      try
      {
        var compileResult = RunCommand(solution, "/clean", inactiveEvent, cancelToken);
        solution.RebuildConfig();
        // After /clean a compile result that is still present counts as an error, which stops the
        // following RunBuild from running.
        if (solution.IsCompiled)
        {
          solution.AcpError = true;
        }
        return (!solution.AcpError && compileResult && RunBuild(solution, inactiveEvent, cancelToken));
      }
      catch (Exception e)
      {
        EPLogger.Current.Warn(LogPrefix.RBEN, "ISaGRAFInstance.CleanAndBuild ISaGRAF solution could not be build", e);
      }

      return false;
    }

    /// <summary>
    /// Runs `Acp.exe acp "&lt;solution&gt;" &lt;command&gt;` hidden and blocks until exit. It
    /// returns false only if the process was already tracked; the build outcome itself is judged by
    /// the caller from the solution state.
    /// </summary>
    private bool RunCommand(ISaGRAFSolution solution, string command, Action<Process> inactiveEvent, SafeTokenSource cancelToken = null)
    {
      solution.AcpError = false;
      Process process = new Process();
      ProcessStartInfo startInfo = new ProcessStartInfo(AcpProgramPath)
      {
        WindowStyle = ProcessWindowStyle.Hidden,
        Arguments =
              $"acp \"{solution.SolutionFilePath}\" {command}",
        CreateNoWindow = true,
        UseShellExecute = false
      };
      process.StartInfo = startInfo;
      process.Start();

      // The timer starts before WaitForExit. If Acp is still running after EstimatedBuildTimeout,
      // ProcessTimeoutCallback hands the process to inactiveEvent.
      if (!processQueue.TryAdd(process, new TimerInactiveObj(
        new Timer(ProcessTimeoutCallback, process, EstimatedBuildTimeout, Timeout.Infinite), inactiveEvent)))
      {
        return false;
      }

      if (cancelToken != null)
      {
        // Cancellation kills the process, which ends WaitForExit below; the HasExited check avoids
        // killing a process that has already finished.
        cancelToken.Token.Register(() =>
        {
          if (!process.HasExited)
          {
            process.Kill();
          }
        });
      }

      process.WaitForExit();
      // Removes and disposes the timer entry once the process ended in time; if the timer already
      // fired, the entry is gone and this does nothing.
      ReleaseTimerProcess(process);
      return true;
    }

    private void ProcessTimeoutCallback(object state)
    {
      var process = state as Process;
      if (process != null && !process.HasExited)
      {

        // The entry may already have been removed by an exit racing the timer, so it is looked up
        // with TryGetValue on the timer thread.
        if (processQueue.TryGetValue(process, out var timerObj))
        {
          timerObj.InactiveEvent?.Invoke(process);
        }
      }
      // Releasing here makes the inactivity event one-shot and leaves nothing for RunCommand to
      // dispose later.
      ReleaseTimerProcess(process);
    }

    private void ReleaseTimerProcess(Process process)
    {
      if (process == null)
      {
        return;
      }

      // Only the caller whose TryRemove succeeds disposes the entry, so an exit racing the timer
      // cannot dispose it twice.
      if (processQueue.ContainsKey(process) && processQueue.TryRemove(process, out var obj))
      {
        obj.Dispose();
      }
    }

    public bool ExecuteISaGRAFWithAddin(ISaGRAFSolution solution, string destinationFilePath, string projectName, Action<Process> inactiveEvent = null, SafeTokenSource cancelToken = null)
    {
      // Unlike RunBuild, an empty solution file path also stops the run here.
      if (!IsFilesAvailable || cancelToken?.IsCancellationRequested == true || string.IsNullOrEmpty(solution.SolutionFilePath))
      {
        EPLogger.Current.Warn(LogPrefix.RBEN, $"{nameof(ISaGRAFInstance)}.{nameof(RunBuild)} ISaGRAF solution could not be build = IsFilesAvailable:{IsFilesAvailable} | IsLicensed:{IsLicensed} | solution.IsValid:{solution.IsValid}");
        return false;
      }

      try
      {
        Process process = new Process();
        ProcessStartInfo startInfo = new ProcessStartInfo(AcpProgramPath);
        startInfo.WindowStyle = ProcessWindowStyle.Normal;
        startInfo.UseShellExecute = false;
        // The destination path is passed as Base64 of its UTF-8 bytes, so spaces, quotes or
        // backslashes cannot break the command line.
        var encodedFilePath = Convert.ToBase64String(Encoding.UTF8.GetBytes(destinationFilePath));
        startInfo.Arguments =
              $"/mdi \"{solution.SolutionFilePath}\" /out epro.import:{encodedFilePath}" +
              $"epro.export:{encodedFilePath}" +
              $"epro.project:{projectName}";
        process.StartInfo = startInfo;
        process.Start();
        process.WaitForExit();

        // Acp runs visibly and is waited on. The result is then judged from a fresh solution
        // loaded from ISaGRAFConsts.IsagrafProjectPath, not from the passed one.
        solution = new ISaGRAFSolution(this, ISaGRAFConsts.IsagrafProjectPath);
        if (!solution.IsCompiled)
        {
          solution.AcpError = true;
        }

        return (!solution.AcpError && solution.IsBuilt);

      }
      catch (Exception e)
      {
        EPLogger.Current.Warn(LogPrefix.RBEN, "ISaGRAFInstance.RunBuild ISaGRAF solution could not be build", e);
      }

      return false;
    }

    //extension copy
    public bool CopyIsagrafAutomationExtension()
    {
      try
      {
        // The source folder ISaGRAF\AddIn resolves against the current working directory, and the
        // ExtensionName.* pattern picks up every add-in file, such as the DLL and the .AddIn file.
        var addinsAssembliesFullFilePath = Path.GetFullPath("ISaGRAF\\AddIn") + $"\\{ISaGRAFInstance.ExtensionName}.*";

        var packagesToLoadFolder = Path.Combine(Path.GetDirectoryName(AcpProgramPath), PackagesToLoadFolder);
        if (!CopyFiles(addinsAssembliesFullFilePath, packagesToLoadFolder))
        {
          EPLogger.Current.Warn(LogPrefix.RBEN, "ISaGRAFInstance.CopyIsagrafAutomationExtension Unable to copy extension to ISaGRAF PackagesToLoad folder");
          return false;
        }

        return true;
      }
      catch (Exception e)
      {
        EPLogger.Current.Warn(LogPrefix.RBEN, "ISaGRAFInstance.CopyIsagrafAutomationExtension Unable to copy extension to ISaGRAF PackagesToLoad folder", e);
      }

      return false;
    }

    private static bool CopyFiles(string sourceWildcard, string targetDirectory)
    {
      ProcessStartInfo procStartInfo = new ProcessStartInfo();
      procStartInfo.CreateNoWindow = true;
      procStartInfo.UseShellExecute = true;
      procStartInfo.FileName = "cmd.exe";
      procStartInfo.WindowStyle = ProcessWindowStyle.Hidden;
      procStartInfo.Arguments = "/C copy \"" +
                                sourceWildcard + "\" \"" +
                                targetDirectory + "\\\" /Y";
      // Verb "runas" asks for elevation so protected install folders can be written; it needs
      // UseShellExecute set to true above.
      procStartInfo.Verb = "runas";

      try
      {
        using (var process = Process.Start(procStartInfo))
        {
          process.WaitForExit();
        }

        // True means the elevated cmd started and exited. A failure to start, such as a refused
        // elevation prompt, is logged and gives false.
        return true;
      }
      catch (Exception e)
      {
        EPLogger.Current.Error(LogPrefix.RBEN, "ISaGRAFInstance.CopyFiles Copy ISaGRAF extension error", e);
      }

      return false;
    }
  }
}
