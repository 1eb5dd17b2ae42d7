using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Text;

// custom function created to to parse .csv-File (Microsoft Access Tabelle mit Trennzeichen Semikolon)

namespace SyvaLin.GeneralUtilities
{
    public class CcsvFile
    {
        /// <summary>
        /// Yields lines lazily after skipping the first one as a header. The file stays open until
        /// enumeration ends.
        /// </summary>
        public static IEnumerable<string> ReadFile(string strFileName)
        {
            using (var reader = new StreamReader(strFileName, Encoding.UTF8))
            {
                var line = reader.ReadLine();       // skip line 1 with column description

                while ((line = reader.ReadLine()) != null)
                {
                    yield return(line);
                }
            }
        }
    }
}
