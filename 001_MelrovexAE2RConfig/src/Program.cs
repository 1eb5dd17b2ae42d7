using System;
using System.Windows.Forms;
using System.Threading;

using Melrovex.AE2RConfig.View;
using Melrovex.AE2RConfig.Toolbox;
using AE2RConfig.Init;

namespace Melrovex.AE2RConfig
{
    // See http://www.codeproject.com/Tips/100695/Restricting-an-application-to-a-single-instance-an.aspx
    public static class Program
    {
        /// <summary>
        /// Created with initial ownership. If another process in the same session already holds the
        /// name, ownership is not granted and WaitOne below decides.
        /// </summary>
        private static Mutex mutex = new Mutex(true, "Local\\AE2RConfigInstanceSE");

        [STAThread]
        public static void Main(string[] args)
        {
            // Show previous instance and quit this one if already an instance open.
            if (! mutex.WaitOne(TimeSpan.Zero, true))
            {
                // Broadcasts WMSHOWME so the running instance can bring its window forward. This
                // process then exits without opening a window.
                NativeMethods.PostMessage((IntPtr)NativeMethods.HWND_BROADCAST, NativeMethods.WMSHOWME, IntPtr.Zero, IntPtr.Zero);
                return;
            }
            
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            // Initialize the search paths for managed and native DLLs.
            string initErrorMessage = String.Empty;
            bool initResult = InitClass.Init(ref initErrorMessage);

            // Check results of the initialization
            if (!initResult)
            {
                MessageBox.Show(String.Format("{0} or one of its dependencies is missing. Closing AE2RConfig.", initErrorMessage), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                
                // Uninitialize before exiting program
                InitClass.UnInit();
                return;
            }

            // Open main form
            AE2RConfigForm form = new AE2RConfigForm();
            if (args.Length != 0)
            {
                // Only the first argument is used, as the path of the ini file to open.
                form.LoadIniFile(args[0]);
            }
            Application.Run(form);
            
            // Uninitialize before exiting program
            InitClass.UnInit();
        }
    }

}
