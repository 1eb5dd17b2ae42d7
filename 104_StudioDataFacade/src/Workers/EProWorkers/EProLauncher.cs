namespace Studio.Data.Facade.Workers.EProWorkers
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;

    using Studio.Data.Facade.FilesManagement;

    /// <summary>
    /// The e pro launcher.
    /// </summary>
    public class EProLauncher
    {
        /// <summary>
        /// E-Pro process.
        /// </summary>
        private Process eProProcess;

        /// <summary>
        /// E-Pro editor.
        /// </summary>
        private FileExternalEditor eProEditor;

        /// <summary>
        /// Occurs when E-Pro exits.
        /// </summary>
        public EventHandler Exited;
        
        /// <summary>
        /// Forces unlock of studio.
        /// </summary>
        public bool ForceStudioUnlock;

        /// <summary>
        /// Gets a value indicating whether is E-Pro installed.
        /// </summary>
        public bool IsEProInstalled
        {
            // The launcher counts as installed only when an external editor with the id
            // "Id_VelraBex" is registered. Launch does nothing otherwise.
            get { return this.eProEditor != null; }
        }

        /// <summary>
        /// E-Pro exit code.
        /// </summary>
        public EProUtils.ESResultCodes ExitCode = EProUtils.ESResultCodes.Failed;

        /// <summary>
        /// Initializes a new instance of the <see cref="EProLauncher"/> class.
        /// </summary>
        /// <param name="filesManager">
        /// The files manager. 
        /// </param>
        public EProLauncher(IFilesManager filesManager)
        {
            if (filesManager != null && filesManager.Editors != null)
            {
                foreach (IFileEditor editor in filesManager.Editors)
                {
                    var externalEditor = editor as FileExternalEditor;
                    // The first editor with this id is used.
                    if (externalEditor != null && externalEditor.IDName == "Id_VelraBex")
                    {
                        this.eProEditor = externalEditor;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Launches E-Pro standalone application.
        /// </summary>
        /// <param name="args">
        /// Arguments which will be passed into E-Pro process. 
        /// </param>
        /// <returns>
        /// Result of process launching. 
        /// </returns>
        public bool Launch(List<string> args = null)
        {
            if (!this.IsEProInstalled)
            {
                return false;
            }

            if (args == null)
            {
                args = new List<string>();
            }

            // /NOWARNING is added while DisplayStartupWarning is false. It is set again only when
            // a run ends with EulaNotAccepted.
            if (!EProUtils.DisplayStartupWarning)
            {
                args.Add("/NOWARNING");
            }

            // The editor's LockStudio setting is saved so a forced unlock can be undone once the
            // start succeeds.
            bool lockStudio = this.eProEditor.LockStudio;

            if (lockStudio && this.ForceStudioUnlock)
            {
                this.eProEditor.LockStudio = false;
            }

            // This relies on FileExternalEditor.LastProcess holding the process that was just
            // started.
            if (this.eProEditor.Start(this.eProEditor.Path, args, Path.GetDirectoryName(this.eProEditor.Path), false) && FileExternalEditor.LastProcess != null)
            {
                // The original setting is restored only after a successful start. After a failed
                // start the editor keeps LockStudio false.
                this.eProEditor.LockStudio = lockStudio;

                this.eProProcess = FileExternalEditor.LastProcess;
                // EnableRaisingEvents must be true for Process.Exited to fire.
                this.eProProcess.EnableRaisingEvents = true;
                this.eProProcess.Exited += this.OnEProExited;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Kills E-Pro process.
        /// </summary>
        public void Kill()
        {
            if (this.eProProcess == null)
            {
                return;
            }

            // The handler is detached before Kill, so a killed process does not report an exit
            // code.
            this.eProProcess.Exited -= this.OnEProExited;
            this.eProProcess.Kill();
        }

        /// <summary>
        /// The on e pro exited.
        /// </summary>
        /// <param name="sender">
        /// The sender. 
        /// </param>
        /// <param name="e">
        /// The e. 
        /// </param>
        private void OnEProExited(object sender, EventArgs e)
        {
            if (this.eProProcess != null)
            {
                this.eProProcess.Exited -= this.OnEProExited;
            }

            // The exit code is cast straight to ESResultCodes. A value outside the enum matches no
            // case in the worker's handler.
            this.ExitCode = (EProUtils.ESResultCodes)this.eProProcess.ExitCode;
            // The startup warning is shown again on the next launch only when this run ended
            // because the licence terms were not accepted.
            EProUtils.DisplayStartupWarning = this.ExitCode == EProUtils.ESResultCodes.EulaNotAccepted;
            if (this.Exited != null)
            {
                this.Exited(sender, e);
            }
        }
    }
}
