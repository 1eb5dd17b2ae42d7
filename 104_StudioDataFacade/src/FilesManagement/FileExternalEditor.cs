using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.IO;
using Microsoft.Win32;
using Studio.Data.Library;
using Studio.Infrastructure;
using System.Threading;
using System.Runtime.InteropServices;
using WinFormsUI.Docking;
using Studio.Logger;
using System.Windows.Forms;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Editor and comparator for external file.
	/// </summary>
	public class FileExternalEditor : FileAbstractEditor
	{
        #region Public Properties -----------------------------------------------

        /// <summary>
        /// Get the last Launched application.
        /// </summary>
        public static Process LastProcess
        {
            get
            {
                // The lock makes sure reads see the reference written by the latest launch.
                // StartProcess assigns lastProcess without taking this lock.
                lock (lastProcessLock)
                {
                    return lastProcess;
                }
            }
        }

        /// <summary>
        /// Get the last launched application's principal window's handle.
        /// 
        /// The GetWindowText API need to call Process.LastProcessWindowHandle,
        /// to get the process window handle.
        /// </summary>
        public static IntPtr LastProcessWindowHandle
        {
            get
            {
                lock (lastProcessLock)
                {
                    try
                    {
                        // HasExited and MainWindowHandle throw InvalidOperationException when the
                        // Process has no associated process. That case is mapped to IntPtr.Zero.
                        if (lastProcess != null && !lastProcess.HasExited)
                        {
                            return lastProcess.MainWindowHandle;
                        }
                        return IntPtr.Zero;
                    }
                    catch (InvalidOperationException)
                    {
                        return IntPtr.Zero;
                    }
                }
            }
        }
        /// <summary>
        /// Gets or sets the work directory for the file editor.
        /// </summary>
        public string WorkDirectory 
		{ 
			get; 
			set; 
		}

        /// <summary>
        /// Gets or sets the ID of the group of the file editor in sqlite : FileGroups.
        /// </summary>
        public int GroupId
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the index of the file editor in sqlite : FileEditors.
        /// Order == -1 is included data from last version. 
        /// </summary>
        public int Order
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets lockstudio.
        /// True if external application should stop Studio.
        /// </summary>
        public bool LockStudio
        {
            get;
            set;
        }

		/// <summary>
		/// Gets or sets the name of the executable file.
		/// </summary>
		/// <see cref="FileExternalEditor.Name"/>
		public string IDName
		{
			get
			{

				// When no ID was set, the display name stands in for it. So ContainsId also
				// matches by name.
				if( string.IsNullOrEmpty(mIDName) )
				{
					return Name;
				}
				return mIDName;
				
			}
			set
			{
				// Null, empty or whitespace-only values are stored as empty, which makes the
				// getter fall back to Name. Other values are trimmed first.
				if( string.IsNullOrEmpty(value) ||
					string.IsNullOrEmpty(value.Trim()) )
				{
                    mIDName = string.Empty;
					return;
				}
                mIDName = value.Trim();
			}
		}
        
		/// <summary>
		/// Gets or sets the path to the executable file.
		/// </summary>
		public string Path
		{
			get { return mPath; }
			set
			{
				mPath = value;
				// Clearing the cached expansion forces ExpandedPath to resolve the new path again
				// on its next read.
				lock(this)
				{
					mExpandedPath = string.Empty;
				}
			}
		}

		/// <summary>
		/// Returns true, if file is built-in.
		/// </summary>
		public bool IsBuildIn
		{
			get;
			set;
		}

		/// <summary>
		/// Returns true, if shortcut should be added to menu.
		/// </summary>
		public bool AddShortcut
		{
			get;
			set;
		}

		/// <summary>
		/// Returns true, if file is editable.
		/// </summary>
		public bool IsEditable 
		{ 
			get; 
			set; 
		}

		/// <summary>
		/// Returns true, if file is removable.
		/// </summary>
		public bool IsRemovable
		{
			get;
			set;
		}

		#endregion

		#region Public readonly properties -------------------------------------

		/// <summary>
		/// Returns the expanded real path to executable file.
		/// </summary>
		public string ExpandedPath
		{
			get
			{
				// This is double-checked lazy resolution. The unlocked check avoids locking on
				// each read, and the locked check keeps two threads from both resolving. A path
				// that resolves to empty is resolved again on every read.
				if (string.IsNullOrEmpty(mExpandedPath))
				{
                    lock (this)
                    {
                        if (string.IsNullOrEmpty(mExpandedPath))
                        {
                            mExpandedPath = FindRealPath(Path);
                        }
                    }
				}
				return mExpandedPath;
			}
		}

		/// <summary>
		/// Returns true, if executable file exists.
		/// </summary>
		public bool IsFaultless
		{
			// This hits the file system on every read.
			get { return System.IO.File.Exists(ExpandedPath); }
		}

        /// <summary>
        /// It is true, if the editor is external.
        /// </summary>
        public override bool IsExternal
        {
            get { return true; }
        }

		#endregion

		#region Public and protected constructors ------------------------------

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="name">The name of the editor.</param>
		/// <param name="path">The path to this editor's file.</param>
		/// <param name="arguments">The arguments to be used when opening the file proxy.</param>
		/// <param name="lockStudio">True if external software is blocking. Parameter is save in DB</param>
		public FileExternalEditor(string name, string path, string arguments, bool lockStudio)
			: base(name)
		{
			WorkDirectory = string.Empty;
			// The backing field is set directly, so the cached expansion starts empty and is
			// filled on the first read of ExpandedPath.
			mPath = path;
			Arguments = arguments;
			AddShortcut = true;
			IsEditable = true;
			IsRemovable = true;
			IsBuildIn = false;
            IDName = string.Empty;
			LockStudio = lockStudio;
            GroupId = 0;
		}

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="name">The name of the editor.</param>
        /// <param name="path">The path to this editor's file.</param>
        /// <param name="arguments">The arguments to be used when opening the file proxy.</param>
       public FileExternalEditor(string name, string path, string arguments)
           : this(name, path, arguments, true)
        {
        }
        #endregion

		#region Public static methods -------------------------------------------

        /// <summary>
        /// Returns real path to file based on system variables like %programfiles%\...
        /// </summary>
        /// <param name="applicationPath">The path to file.</param>
        /// <returns>Real path to file.</returns>
        public static string FindRealPath(string applicationPath)
        {
            // Resolution order is environment variables first, then each PATH folder, then the App
            // Paths registry key. The first existing file wins.
            string realPath = Environment.ExpandEnvironmentVariables(applicationPath);
            bool exists = System.IO.File.Exists(realPath);
            try
            {
                // next try - take as it is if executable is in PATH environment
                if (!exists)
                {
                    // If PATH is not set, GetEnvironmentVariable returns null and Split throws
                    // NullReferenceException. The catch below then makes the whole method return
                    // the unexpanded input.
                    IEnumerable<string> enviromntEnv = Environment.GetEnvironmentVariable("PATH").Split(new Char[] { ';' });

                    foreach (string strPath in enviromntEnv)
                    {
                        // Each PATH entry is expanded separately, because entries may contain
                        // variables of their own. A rooted realPath makes Combine ignore the
                        // folder.
                        string strCheckPath = System.IO.Path.Combine(Environment.ExpandEnvironmentVariables(strPath), realPath);
                        exists = System.IO.File.Exists(strCheckPath);
                        if (exists)
                        {
                            realPath = strCheckPath;
                            break;
                        }
                    }
                }
			

                // next try - take as it is if executable is in registry under App Paths
                if (!exists)
                {
                    // The key name is built from the path as given, so only a bare file name such
                    // as "app.exe" can match an App Paths entry.
                    RegistryKey applicationKey =
                        Microsoft.Win32.Registry.LocalMachine.OpenSubKey(string.Format(@"Software\Microsoft\Windows\CurrentVersion\App Paths\{0}", realPath));
                    if (applicationKey != null)
                    {
                        string[] valueNames = applicationKey.GetValueNames();

                        if (valueNames.Length > 0)
                        {
                            // The first value name is used, not explicitly the default value. A
                            // non-string value makes the cast throw, which is caught below.
                            string path = (string)applicationKey.GetValue(valueNames[0]);
                            // Registry paths are often quoted. The quotes are trimmed so that
                            // File.Exists can see the file.
                            path = path.Trim(new char[] { '"' });
                            exists = System.IO.File.Exists(path);
                            if (exists)
                            {
                                realPath = path;
                            }
                        }

                        applicationKey.Close();
                    }
                }
            }
            catch
            {
                exists = false;
            }

            // When no lookup finds a file, the original input is returned, not the
            // variable-expanded text.
            if (!exists)
            {
                return applicationPath;
            }
            return realPath;
        }

		#endregion

        #region Protected methods ----------------------------------------------

        /// <summary>
        /// Can't Merge files, shoild be use OpenFile method.
        /// </summary>
        /// <param name="srcFileProxy">Source file to merge</param>
        /// <param name="dstFileProxy">Destination file to wich merge source file.</param>
        /// <returns></returns>
        public override bool MergeFiles(IFileProxy srcFileProxy, IFileProxy dstFileProxy)
        {
            // External editors never merge. Callers get false and must fall back to opening the
            // file.
            return false;
        }

        /// <summary>
        /// There are no methods to open file with a path (the filepath can't empty).
        /// In this case the argument is lost.
        /// </summary>
        /// <param name="fileProxy">The file proxy.</param>
        /// <returns>Always false.</returns>
        public override bool OpenFile(IFileProxy fileProxy)
        {
            return false;
        }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="path">The path to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFile(DockPanel panel, string path) 
		{
            // Uses the editor's stored Arguments. The panel is never used by external editors,
            // because the file opens in a separate process.
            return OpenFile(panel, path, this.Arguments);
        }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="path">The path to use.</param>
        /// <param name="arguments">The arguments to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public bool OpenFile(DockPanel panel, string path, string arguments)
        {
            return OpenFile(panel, path, arguments, null);
        }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="path">The path to use.</param>
        /// <param name="arguments">The arguments to use.</param>
        /// <param name="ext">To indicates the file with new extension.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public virtual bool OpenFile(DockPanel panel, string path, string arguments, string ext)
        {
            if (string.IsNullOrEmpty(path))
            {
                return false;
            }

            if (!string.IsNullOrEmpty(ext))
            {
                // The extension of the path passed to the process is replaced. For example "a.txt"
                // with "xml" becomes "a.xml". That file is not checked for existence.
                path = System.IO.Path.ChangeExtension(path, ext);
            }

            // Only the resolved executable is checked. A missing program returns false before
            // anything is launched.
            if (!System.IO.File.Exists(ExpandedPath))
            {
                return false;
            }

            return Start(ExpandedPath, path, arguments, WorkDirectory, SingleInstanceAllowed);
        }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="proxy">The file proxy to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFile(DockPanel panel, IFileProxy proxy)
        {
            return OpenFile(panel, proxy, Arguments, null);
        }

        /// <summary>
        /// Opens the file in file editor using a specific file extension.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="proxy">The file proxy to use.</param>
        /// <param name="extensions">The extensions string to use.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public override bool OpenFile(DockPanel panel, IFileProxy proxy, string extensions)
        {
            return OpenFile(panel, proxy, Arguments, extensions);
        }

        /// <summary>
        /// Opens the file in file editor.
        /// </summary>
        /// <param name="panel">Dock panel for the file editor's form.</param>
        /// <param name="proxy">The file proxy to use.</param>
        /// <param name="arguments">The arguments to use.</param>
        /// <param name="ext">To indicates the file with new extension.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public bool OpenFile(DockPanel panel, IFileProxy proxy, string arguments, string ext)
        {
            if (proxy == null)
            {
                return false;
            }
            // A proxy whose file is not on disk is refused, so dummy proxies never start an
            // external program.
            if (!proxy.FileExistOnDisk)
            {
                return false;
            }

            return OpenFile(panel, proxy.Path, arguments, ext);
        }

        #endregion

        #region Public static methods -------------------------------------------

        /// <summary>
        /// Starts external application and opens a file.
        /// </summary>
        /// <param name="pathApp">Application to start.</param>
        /// <param name="pathFile">File to open.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        /// <param name="singleInstanceAllowed">True, only single instance of command is allowed.</param>
        public virtual bool Start(string pathApp, string pathFile, string options, string workDirectory, bool singleInstanceAllowed) 
		{
            bool isStarted = StartProcess(pathApp, pathFile, options, workDirectory, singleInstanceAllowed);
            // The studio is locked only after a launch that succeeded. A pooled thread then runs
            // the wait command, so the UI thread is not blocked.
            if (isStarted && LockStudio)
            {
                CommandManager.GetCommand("LockStudio").Execute();
                ThreadPool.QueueUserWorkItem(WaitForProcessExit);
            }
		    return isStarted;
		}

        /// <summary>
        /// Start external application
        /// </summary>
        /// <param name="pathApp">Application to start.</param>
        /// <param name="cmdParameters">Command parameters for the application</param>
        /// <param name="workDirectory">Work directory for this file editor.</param>
        /// <param name="singleInstanceAllowed">True, only single instance of command is allowed.</param>
        /// <returns>True, if operation succeed. False, if operation failed.</returns>
        public virtual bool Start(string pathApp, List<string> cmdParameters, string workDirectory, bool singleInstanceAllowed) 
        {
            bool isStarted = StartProcess(pathApp, cmdParameters, workDirectory, singleInstanceAllowed);
            if (isStarted && LockStudio)
            {
                CommandManager.GetCommand("LockStudio").Execute();
                ThreadPool.QueueUserWorkItem(WaitForProcessExit);
            }
            return isStarted;
        }

        /// <summary>
        /// No process is passed along. The command is expected to pick the process up through
        /// LastProcess, so an overlapping launch can change which process is awaited.
        /// </summary>
        private void WaitForProcessExit(object state)
        {
            CommandManager.GetCommand("LockedWaitForProcessExit").Execute();
        }

        /// <summary>
        /// Start extern application and send file as command line parameter.
        /// </summary>
        /// <param name="pathApp">Application that will start.</param>
        /// <param name="pathFile">File that be send to application.</param>
        /// <returns>Return is start over.</returns>
        public static bool StartProcess(string pathApp, string pathFile)
        {
            return StartProcess(pathApp, pathFile, string.Empty, string.Empty, false);
        }


        /// <summary>
        /// Start extern application and send file as command line parameter.
        /// </summary>
        /// <param name="pathApp">Application that will start.</param>
        /// <param name="pathFile">File that be send to application.</param>
        /// <param name="options">Command options for the external application.</param>
        /// <returns>Return is start over.</returns>
        public static bool StartProcess(string pathApp, string pathFile, string options)
        {
            return StartProcess(pathApp, pathFile, options, string.Empty, false);
        }

        /// <summary>
        /// Start extern application and send file as command line parameter.
        /// </summary>
        /// <param name="pathApp">Application that will start.</param>
        /// <param name="pathFile">File that be send to application.</param>
        /// <param name="options">Command options for the external application.</param>
        /// <param name="workDirectory">Work directory for the external application.</param>
        /// <returns>Return is start over.</returns>
        public static bool StartProcess(string pathApp, string pathFile, string options, string workDirectory)
        {
            return StartProcess(pathApp, pathFile, options, workDirectory, false);
        }

        /// <summary>
        /// Start extern application and send file as command line parameter.
        /// </summary>
        /// <param name="pathApp">Application that will start.</param>
        /// <param name="cmdParameters">Command parameters for the application</param>
        /// <param name="workDirectory">Work directory for this file editor.</param>
        /// <param name="singleInstanceAllowed">True, only single instance of command is allowed.</param>
        /// <returns>True, when external application started successfuly, else false</returns>
        public static bool StartProcess(string pathApp, List<string> cmdParameters, string workDirectory, bool singleInstanceAllowed)
        {
            // The executable is passed unquoted: the process start quotes a path with spaces
            // itself on Windows, and Mono would take added quotes as part of the name.
            string appName = System.IO.Path.GetFileNameWithoutExtension(pathApp);

            StringBuilder sB = new StringBuilder();

            foreach (var cmd in cmdParameters)
            {
                // Each parameter is appended as is after a space, with no quoting. Values that
                // contain spaces or quotes must already be quoted by the caller.
                sB.AppendFormat(" {0}", cmd);
            }

            string cmdOptions = sB.ToString();

            ProcessStartInfo processStartInfo = new ProcessStartInfo(pathApp);
            if (!string.IsNullOrEmpty(cmdOptions))
            {
                processStartInfo.Arguments = cmdOptions;
            }

            // With ErrorDialog set, Windows shows its own error box when the launch fails, in
            // addition to the false return value.
            processStartInfo.ErrorDialog = true;
            try
            {
                // Give an option to use custom working directory. By default
                // the directory of the external programm will be used as
                // working directory
                if (String.IsNullOrEmpty(workDirectory))
                {
                    // GetDirectoryName throws on illegal path characters. That is swallowed, so
                    // the default working directory is then used.
                    processStartInfo.WorkingDirectory = System.IO.Path.GetDirectoryName(pathApp);
                }
                else
                {
                    processStartInfo.WorkingDirectory = workDirectory;
                }
            }
            catch
            {
            }

            try
            {
                Process[] runningProcesses = Process.GetProcessesByName(appName);
                // The check is by process name, so any running program with the same file name
                // blocks a single-instance launch, even one from another folder.
                bool launchSingleInstance = runningProcesses.Length == 0;

                // If only single instance is allowed, then start application,
                // if and only if the another instance is not running.
                // Otherwise start new instance of the application.
                if (singleInstanceAllowed && !launchSingleInstance)
                {
                    return false;
                }

                // Process.Start can return null when an existing process is reused. lastProcess is
                // then null, and LastProcessWindowHandle returns zero.
                lastProcess = Process.Start(processStartInfo);
            }
            catch (Exception ex)
            {
                // Any launch failure, for example a missing executable or a denied access, is
                // logged and reported as false and never rethrown.
                EventLogger.Instance.WriteException(ex);
                return false;
            }

            return true;
        }

		/// <summary>
		/// Starts process and sends file as command line parameter.
		/// </summary>
		/// <param name="pathApp">Application that will start.</param>
		/// <param name="pathFile">File that be send to application.</param>
		/// <returns>Return is start over.</returns>
		public static bool StartProcess(string pathApp, string pathFile, string options, string workDirectory, bool singleInstanceAllowed)
		{
            string appName = System.IO.Path.GetFileNameWithoutExtension(pathApp);

            StringBuilder sB = new StringBuilder();
            if (!string.IsNullOrEmpty(options))
            {
                sB.Append(options);
            }

            if (!string.IsNullOrEmpty(pathFile))
            {
                // The file path is always wrapped in quotes and placed after the options. For
                // example, options "/r" and file C:\a b.txt give /r "C:\a b.txt".
                sB.AppendFormat(" \"{0}\"", pathFile);
            }

		    string cmdOptions = sB.ToString();

            ProcessStartInfo processStartInfo = new ProcessStartInfo(pathApp);
            if (!string.IsNullOrEmpty(cmdOptions))
            {
                processStartInfo.Arguments = cmdOptions;
            }

		    processStartInfo.ErrorDialog  = true;
            try 
            {
				// Give an option to use custom working directory. By default
				// the directory of the external programm will be used as
				// working directory
                if(String.IsNullOrEmpty(workDirectory))
                {
                    processStartInfo.WorkingDirectory = System.IO.Path.GetDirectoryName(pathApp);
                }
                else
                {
                    processStartInfo.WorkingDirectory = workDirectory;
                }
			}
			catch 
			{
			}

		    try
		    {
		        // This is the same name-based single-instance check as in the list overload.
		        Process[] runningProcesses = Process.GetProcessesByName(appName);
                bool launchSingleInstance = runningProcesses.Length == 0;

                // If only single instance is allowed, then start application,
                // if and only if the another instance is not running.
                // Otherwise start new instance of the application.
                if(singleInstanceAllowed && !launchSingleInstance)
                {
                    return false;
                }

		         lastProcess = Process.Start(processStartInfo);
		    }
		    catch (Exception ex)
		    {
                EventLogger.Instance.WriteException(ex);
		        return false;
		    }

		    return true;
		}

        #endregion

        #region private attributes ---------------------------------------------
        private string mIDName;
        private string mPath;
        private string mExpandedPath;
        /// <summary>
        /// This is static, so it is shared by every external editor. The most recent launch from
        /// any editor replaces it.
        /// </summary>
        private static Process lastProcess = null;

        //Usage of lastProcessLock to avoid entering both branching statements
        //with exceptions arising before process expiration. The method is expected to
        //return IntPtr.Zero.
        private static object lastProcessLock = new object();

        #endregion

		#region public attributes ---------------------------------------------
		/// <summary>
		/// Gets or sets the arguments to be used when opening the file.
		/// </summary>
		public string Arguments
		{
			get;
			set;
		}
		#endregion
	} //-- FileExternalEditor
} //-- Studio.Data.Facade.FilesManagement
