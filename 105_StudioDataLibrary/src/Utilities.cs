/*
 * Provides static helpers: argument guards for an element and its parent, a name check against
 * invalid file-name characters, string truncation, and a mapping from the running Windows version
 * number to a named release.
 */
using System.IO;
using System;
using Studio.Security;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library
{
    public static class Utilities
    {
        /// <summary>
        /// Each name covers the releases that share one major.minor number; GetOsVersion fills
        /// these in.
        /// </summary>
        public enum OsVersion
        {
            Win81OrServer2012R2,
            Win8OrServer2012,
            Win7OrServer2008R2,
            WinVistaOrServer2008,
            WinXPx64OrServer2003,//As Server 2003 and XP 64 bits share the same version, no way to discriminate
            WinXPx86,
            Win2k,
            Other
        }

        public static void CheckInput(IElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
        }

        /// <summary>
        /// Returns the parent cast to TParentType. A null element throws from CheckInput. A parent
        /// that is missing or of another type throws ArgumentNullException naming element.Parent.
        /// </summary>
        public static TParentType CheckInputAndInputParentType<TParentType>(IElement element) where TParentType : class
        {
            CheckInput(element);
            var elementAsParent = element.Parent as TParentType;
            if (elementAsParent == null)
            {
                throw new ArgumentNullException("element.Parent");
            }
            return elementAsParent;
        }

        /// <summary>
        /// A null element is ignored. A name containing any character from
        /// Path.GetInvalidFileNameChars, such as '?' on Windows, throws ArgumentNullException
        /// naming element.Name.
        /// </summary>
        public static void CheckFileSystemRestrictedCharacters(IElement element)
        {
            //Useless with white list used in ProjectExplorer, replaced with MaxLength
            if(element == null)
            {
                return;
            }
            if(element.Name.IndexOfAny(Path.GetInvalidFileNameChars())>=0)
            {
                throw new ArgumentNullException("element.Name");
            }
        }

        /// <summary>
        /// A null input or a size of zero or less yields an empty string. Otherwise the first
        /// sizeToFit characters are kept, so ("Substation", 3) gives "Sub".
        /// </summary>
        public static string ShrinkToFit(string src, int sizeToFit)
        {
            if(src == null)
            {
                return string.Empty;
            }
            if (sizeToFit <= 0)
            {
                return string.Empty;
            }
            return (src.Length <= sizeToFit) ? src : src.Substring(0, sizeToFit);
        }

        /// <summary>
        /// Reads Environment.OSVersion. Major 5 maps minors 0 to 2, and major 6 maps minors 0 to 3.
        /// Any other pair, such as 6.4 or 10.0, stays Other.
        /// </summary>
        public static OsVersion GetOsVersion()
        {
            Version osVer = Environment.OSVersion.Version;
            OsVersion winVer = OsVersion.Other;

            switch(osVer.Major)
            {
                case 5:
                    switch(osVer.Minor)
                    {
                        case 2:
                            winVer = OsVersion.WinXPx64OrServer2003;
                            break;
                        case 1:
                            winVer = OsVersion.WinXPx86;
                            break;
                        case 0:
                            winVer = OsVersion.Win2k;
                            break;
                    }
                    break;
                case 6:
                    switch(osVer.Minor)
                    {
                        case 3:
                            winVer = OsVersion.Win81OrServer2012R2;
                            break;
                        case 2:
                            winVer = OsVersion.Win8OrServer2012;
                            break;
                        case 1:
                            winVer = OsVersion.Win7OrServer2008R2;
                            break;
                        case 0:
                            winVer = OsVersion.WinVistaOrServer2008;
                            break;
                    }
                    break;
            }
            return winVer;
        }      

    }
}
