/*
 * Imports a file through a native library: LoadPSL loads the library, registers Callback, then
 * asks the library to open the proxy's path, and every string passed to Callback is appended to
 * mSymbols. GetSymbols later parses those strings into symbol and connection lists, so it only has
 * data after the work has run. OnDoWork drives the load and reports a failure message, but sets
 * Succeeded either way.
 */
namespace Studio.Data.Facade.Workers
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Runtime.InteropServices;
    using Studio.Data.Model.Configuration;
    using Studio.Settings.Properties;
    using Melrovex.Globalization;
    using Studio.Data.Library;
    using Studio.Data.Model;
    using Studio.Data.Facade.FilesManagement;
    using Studio.MsgBox;

    /// <summary>
    /// This worker is used to import a psl file
    /// </summary>
    public class ImportPSLWorker : Studio.Data.Facade.BackgroundOperation
    {
        /// <summary>
        /// One parsed record. Keys that are absent leave their field at its default of zero, null
        /// or false.
        /// </summary>
        public class PSLSymbol
        {
            public int type;
            /// <summary>
            /// Filled from the keys "x", "y", "h", "w", "inputs" and "id".
            /// </summary>
            public int x, y, height, width, inputs, id;
            public string text;
            public int status;
            public int index;
            /// <summary>
            /// True when the "inverted" value parses to an integer above zero, so "0" gives false
            /// and "2" gives true.
            /// </summary>
            public bool inverted;
            public string address;
        }

        /// <summary>
        /// A link between two symbols, taken from a four-part "link" value.
        /// </summary>
        public class PSLConnection
        {
            public int srcSymbolId, dstSymbolId;
            public int srcPort, dstPort;
        }

        private IFileProxy mProxy;

        /// <summary>
        /// Each string in mSymbols is split into records on the first separator character, and each
        /// record is split into key=value pairs on the second. For example, "type=3", "id=7" and
        /// "link=7;0;9;1" in one record give a symbol with type 3 and id 7, plus a connection from
        /// port 0 of symbol 7 to port 1 of symbol 9.
        /// </summary>
        public (List<PSLSymbol>,List<PSLConnection>) GetSymbols()
        {
            List<PSLSymbol> result = new List<PSLSymbol>();
            List<PSLConnection> connections = new List<PSLConnection>();

            foreach (string s in mSymbols)
            {
                // A string can hold several records.
                string[] items = s.Split('\x1E');
                List<PSLSymbol> tempResult = new List<PSLSymbol>();
                for (int j = 0; j  < items.Length; j ++)
                {
                    string[] keyValuePairs = items[j].Split('\x1D');
                    PSLSymbol symbol = new PSLSymbol();
                    PSLConnection connection = new PSLConnection();
                    // Int32.Parse throws FormatException on a non-numeric value for any integer
                    // key, which stops the whole parse.
                    for (int i = 0; i < keyValuePairs.Length; i ++)
                    {
                        string[] keyValue = keyValuePairs[i].Split('=');
                        // A pair is skipped unless it splits into exactly two parts, so a value
                        // that itself contains '=' is dropped.
                        if (keyValue.Length == 2)
                        {
                            string key = keyValue[0];
                            string val = keyValue[1];
                            switch (key)
                            {
                                case "type":
                                    symbol.type = Int32.Parse(val);
                                    break;
                                case "id":
                                    symbol.id = Int32.Parse(val);
                                    break;
                                case "address":
                                    symbol.address = val;
                                    break;
                                case "x":
                                    symbol.x = Int32.Parse(val);
                                    break;
                                case "y":
                                    symbol.y = Int32.Parse(val);
                                    break;
                                case "h":
                                    symbol.height = Int32.Parse(val);
                                    break;
                                case "w":
                                    symbol.width = Int32.Parse(val);
                                    break;
                                case "txt":
                                    symbol.text = val;
                                    break;
                                case "inputs":
                                    symbol.inputs = Int32.Parse(val);
                                    break;
                                case "status":
                                    symbol.status = Int32.Parse(val);
                                    break;
                                case "index":
                                    symbol.index = Int32.Parse(val);
                                    break;
                                case "inverted":
                                    symbol.inverted = Int32.Parse(val) > 0;
                                    break;
                                case "link":
                                    String[] values = val.Split(';');
                                    // A link value is added only when it has exactly four
                                    // ';'-separated parts; otherwise it is ignored.
                                    if (values.Length == 4)
                                    {
                                        connection.srcSymbolId = Int32.Parse(values[0]);
                                        connection.srcPort = Int32.Parse(values[1]);
                                        connection.dstSymbolId = Int32.Parse(values[2]);
                                        connection.dstPort = Int32.Parse(values[3]);
                                        connections.Add(connection);
                                    }
                                    break;
                                default:
                                    break;
                            }
                        }
                    }
                    tempResult.Add(symbol);
                    // A symbol is added for every record, even one that holds only a link, in
                    // which case its fields keep their defaults.
                    result.Add(symbol);
                }
            }

            return (result, connections);
        }

        [DllImport("kernel32.dll", SetLastError = true)]
        public static extern IntPtr LoadLibrary(string lib);


        [DllImport("kernel32.dll", SetLastError = true)]
        public static extern void FreeLibrary(IntPtr module);

        [DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Ansi)]
        public static extern IntPtr GetProcAddress(IntPtr module, string proc);

        /// <summary>
        /// The delegates use the cdecl convention, and strings cross as ANSI (LPStr).
        /// </summary>
        [UnmanagedFunctionPointer(
            System.Runtime.InteropServices.CallingConvention.Cdecl)]
        public delegate void SetCallbackFunDelegate(
            CallbackDelegate f);

        [UnmanagedFunctionPointer(
            System.Runtime.InteropServices.CallingConvention.Cdecl)]
        public delegate void CallbackDelegate(
            [MarshalAs(UnmanagedType.LPStr)] string c);

        [UnmanagedFunctionPointer(
            System.Runtime.InteropServices.CallingConvention.Cdecl)]
        public delegate void OpenPSLDelegate(
            [MarshalAs(UnmanagedType.LPStr)] string filePath);

        private List<string> mSymbols;
        /// <summary>
        /// Keeping the delegate in a field keeps it reachable, so the garbage collector does not
        /// collect it while the native library holds its function pointer.
        /// </summary>
        private CallbackDelegate callbackDelegate;

        public ImportPSLWorker(IFileProxy fileProxy)        
        {
            mProxy = fileProxy;
            mSymbols = new List<string>();

        }

        /// <summary>
        /// Returns false if the library or either export cannot be found, or if a call throws. The
        /// library is freed on each path out.
        /// </summary>
        private bool LoadPSL()
        {
            IntPtr hmodule = LoadLibrary("PSLLIBWrapper.dll");
            if (hmodule == IntPtr.Zero)
                return false;

            IntPtr setCallbackProc = GetProcAddress(hmodule, "SetCallbackFunc");
            IntPtr openPSLProc = GetProcAddress(hmodule, "OpenPSL");
            if (setCallbackProc == IntPtr.Zero || openPSLProc == IntPtr.Zero)
            {
                FreeLibrary(hmodule);
                return false;
            }

            try
            {
                SetCallbackFunDelegate setCallback =
                    (SetCallbackFunDelegate)Marshal.GetDelegateForFunctionPointer(
                    setCallbackProc, typeof(SetCallbackFunDelegate));
                // The callback is registered before OpenPSL is called, so the library already has
                // it when the file is opened.
                callbackDelegate = new CallbackDelegate(Callback);
                setCallback(callbackDelegate);

                OpenPSLDelegate openPSL =
                    (OpenPSLDelegate)Marshal.GetDelegateForFunctionPointer(
                    openPSLProc, typeof(OpenPSLDelegate));
                openPSL(mProxy.Path);
                
            }
            catch (Exception)
            {
                FreeLibrary(hmodule);
                return false;
            }

            FreeLibrary(hmodule);
            return true;

        }

        /// <summary>
        /// Called from native code through callbackDelegate; each call adds one raw string for
        /// GetSymbols to parse.
        /// </summary>
        public void Callback(string s)
        {
            mSymbols.Add(s);
        }

        protected override void OnDoWork(System.ComponentModel.DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            if (!LoadPSL())
            {
                ChangeMessage(String.Format("{0}", LanguageResources.GetString("OperationFail")));
            }

            Succeeded = true;
        }
    }
}
