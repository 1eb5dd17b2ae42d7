/*
 * Writes one trace line per call: a universal-format timestamp, then each item followed by a
 * separator, flushed at once since AutoFlush is set.
 */
using System;
using System.Diagnostics;

namespace MelbeZo.Trace_model
{
    public static class HMI_Trace
    {
        public static void TraceLine(params string[] items)
        {
            Trace.AutoFlush = true;
            string sRes = String.Format("{0}, ", DateTime.Now.ToString("u"));
            foreach (string s in items)
            {
                sRes += s;
                sRes += " ,";
            }
            Trace.WriteLine(sRes);
        }
    }
}
