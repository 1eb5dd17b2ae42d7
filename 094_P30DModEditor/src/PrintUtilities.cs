/*
 * Helpers for writing CSV output with ';' as the field separator. writeHeader writes a single
 * header line to a StreamWriter supplied by the caller, who keeps ownership of it. A failed write
 * is reported as -1 instead of an exception.
 */
using System;
using System.Windows.Forms;

using System.IO;

using CsDMod;

namespace P30DModEditor
{
    public class PrintUtilities
    {
        #region MEMBERS

        private const char cSeparator = ';';

        #endregion

        #region MEMBER FUNCTIONS

        public void printAsCsvFile(string _strPrintFileSpec
                                  , dataModel _DMod)
        {
        }


        private int writeHeader(StreamWriter _fsFile)
        {
            int retVal = 0;

            // A single line holding two fields separated by ';'.
            string strCsvHeader = "xxx;yyy";

            try
            {
                _fsFile.WriteLine(strCsvHeader);
            }
            catch ( Exception )
            {
                // The exception is swallowed here, so callers must test for -1.
                retVal = -1;
            }

            return retVal;

        }

        #endregion
    }
}
