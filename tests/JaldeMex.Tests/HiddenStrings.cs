using System;
using System.Reflection;

namespace JaldeMex.Tests
{
    /// <summary>
    /// The program's own strings are hidden (App.Resources.StringDecoder) and their table is not in
    /// the code, so its slots stay empty. The tests fill the slots they need with their own test
    /// values (switch names, the pipe address, the error marker).
    /// </summary>
    public static class HiddenStrings
    {
        public const string PipePrefix = "net.pipe://localhost/jaldemex-test-";
        // The test host's own first argument, so that a hand-over of its command line is seen.
        public static readonly string ResetInfoSwitch = Environment.GetCommandLineArgs()[0];
        public const string ErrorMarker = "[test-marker]";

        private static readonly Type decoder = typeof(global::SettingsViewModel).Assembly.GetType("App.Resources.StringDecoder");

        static HiddenStrings()
        {
            Set("ado", PipePrefix);
            Set("adp", "-");
            Set("aem", ResetInfoSwitch);
            Set("aet", ErrorMarker);
        }

        public static void Ensure()
        {
        }

        /// <summary>
        /// Fills the slot the accessor of that name reads.
        /// </summary>
        private static void Set(string accessor, string value)
        {
            string[] entries = (string[])decoder.GetField("Entries", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);
            MethodInfo method = decoder.GetMethod(accessor, BindingFlags.Static | BindingFlags.Public);
            for (int slot = 0; slot < entries.Length; slot++)
            {
                string old = entries[slot];
                entries[slot] = "#probe";
                bool found = (string)method.Invoke(null, null) == "#probe";
                entries[slot] = old;
                if (found)
                {
                    entries[slot] = value;
                    return;
                }
            }
            throw new InvalidOperationException("No slot for " + accessor);
        }
    }
}
