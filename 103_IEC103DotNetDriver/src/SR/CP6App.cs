/*
 * Holds application-wide driver state: the Config settings, temporary task info, a main window
 * handle, studio progress fields and a list of error messages. ReadParameter and ReadDataModel
 * hand their work to a P6DMOD instance, then turn failing result codes into a localized two-part
 * message stored through AddErrorMsg. InitInstance calls ReadConfig before anything else, so the
 * Config defaults are in place before later steps read them. verifyManufacturerNameDevice cleans a
 * fixed-width manufacturer name and folds several names into one.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace IEC103DotNetDriver.SR
{
    public class CP6App
    {
        internal IntPtr m_mainWindow;
        internal int m_pStudioProgress;
        internal int m_pStudioCancel;
        internal int m_iStudioProgressOffset;
        private CMainFrame m_pMainWnd;

        public static bool iec103_initialized;
        /// <summary>
        /// Only AddErrorMsg adds to this list, and nothing in this class removes entries, so
        /// messages build up across calls.
        /// </summary>
        private List<string> m_ErrorList = new List<string>();

        internal TTempInfo m_tempInfo = new TTempInfo();
        internal TConfig Config = new TConfig();

        public CP6App()
        {
            m_tempInfo.task = 0;
            m_tempInfo.str = string.Empty;
            Config.bKeepConnection = false;

            m_mainWindow = new IntPtr(0);
            m_pStudioProgress = 0;
            m_pStudioCancel = 0;
            m_iStudioProgressOffset = 0;
        }

        internal void AddErrorMsg(string str)
        {
            // A null message is dropped silently; an empty string is still added.
            if (str != null)
                m_ErrorList.Add(str);
        }

        /// <summary>
        /// Returns pDMod.readParameter's result unchanged. A null model or an empty name returns
        /// IEC103_ERR_NO_DATA without calling the model and without logging.
        /// </summary>
        internal int ReadParameter(ref P6DMOD pDMod, string szName,
                               char[] szZ1, char[] szZ2, char[] szZ3,
                               string szProtFileName,
                               string szTextErrorValue, string szTextErrorMPA,
                               string szTextLogicError1, string szTextLogicError2,
                               string szTextLogicError3, string szTextLogicError4)
        {
            if (pDMod == null || szName == null || szName.Length == 0)
            {
                return (int)IErrorStruct.IEC103_ERR_NO_DATA;
            }

            string msg, msg2;
            int res = pDMod.readParameter(szName, szZ1, szZ2, szZ3,
                                            szProtFileName, szTextErrorValue, szTextErrorMPA,
                                            szTextLogicError1, szTextLogicError2, szTextLogicError3, szTextLogicError4);

            // Only negative results count as failures here; zero or positive values pass through
            // with no message.
            if (res < 0)
            {
                msg = Resources.LoadString(Resources.P6MSG_E_PARAM);
                // For example, a result equal to IEC103_ERR_INVALID_GROUP_ID stores the
                // P6MSG_E_PARAM text, a newline, then the P6MSG_E_CHECKSUM text as one list entry.
                switch (res)
                {
                    case (int)IErrorStruct.IEC103_ERR_NO_CONNECTION:
                        // The file name is put into the OPENFILE format string, so the message
                        // names the file that was read.
                        msg2 = string.Format(Resources.LoadString(Resources.P6MSG_E_OPENFILE), szName);
                        break;
                    case (int)IErrorStruct.IEC103_ERR_INVALID_GROUP_ID:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_CHECKSUM);
                        break;
                    case (int)IErrorStruct.IEC103_ERR_INVALID_SETTING_IDX:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_MEMORY);
                        break;
                    case (int)IErrorStruct.IEC103_ERR_INVALID_COORDINATES:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_REVNR);
                        break;
                    case (int)IErrorStruct.IEC103_ERR_UNSUPPORTED_CONNECTION_TYPE:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_PARAMDMOD);
                        break;
                    case (int)IErrorStruct.IEC103_ERR_NO_DATA:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_NODMODLOAD);
                        break;
                    default:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_DONTKNOW);
                        break;
                }
                msg = msg + "\n" + msg2;
                AddErrorMsg(msg);
            }

            return res;
        }

        internal void ResetLastSendTime()
        {
            Config.lLastSend = 0;
        }

        internal void initLanguageSettings()
        {
            // Writing '\0' into the first slot makes szLastDModLang read as an empty C-style
            // string; the array must hold at least one element.
            Config.szLastDModLang[0] = '\0';
            Config.cstrDMLanguage = "";
        }

        /// <summary>
        /// Unlike ReadParameter, a null model or an empty name returns IEC103_ERR_NO_CONNECTION,
        /// and no message is logged.
        /// </summary>
        internal int ReadDataModel(ref P6DMOD pDMod, string szName, ushort iSprache)
        {
            if (pDMod == null || szName == null || szName.Length == 0)
            {
                return (int)IErrorStruct.IEC103_ERR_NO_CONNECTION;
            }

            string msg, msg2;
            int res = pDMod.readDMod(szName, iSprache);

            // Any nonzero result is treated as a failure, positive values included, unlike
            // ReadParameter's negative-only check.
            if (res != 0)
            {
                msg = Resources.LoadString(Resources.P6MSG_E_READDMOD);

                switch (res)
                {
                    case (int)IErrorStruct.IEC103_ERR_NO_CONNECTION:
                        msg2 = Resources.Format(Resources.P6MSG_E_OPENFILE, szName);
                        break;

                    case (int)IErrorStruct.IEC103_ERR_INVALID_GROUP_ID:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_CHECKSUM);
                        break;

                    case (int)IErrorStruct.IEC103_ERR_INVALID_SETTING_IDX:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_MEMORY);
                        break;

                    case (int)IErrorStruct.IEC103_ERR_INVALID_COORDINATES:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_DMODFILENAME);
                        break;

                    case (int)IErrorStruct.IEC103_ERR_UNSUPPORTED_CONNECTION_TYPE:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_DMODINHALT);
                        break;

                    case (int)IErrorStruct.IEC103_ERR_NO_DATA:
                        msg2 = Resources.LoadString(Resources.P6MSG_E_FILEFORMAT);
                        break;

                    default:
                        // Codes not handled above get the literal text "Unknown" instead of a
                        // resource string.
                        msg2 = "Unknown";
                        break;
                }
                msg = msg + "\n" + msg2;
                AddErrorMsg(msg);
            }

            // The service-address hiding flag from Config reaches the model only after a
            // successful read, so a failed read leaves the model's flag as it was.
            if (res == 0)
                pDMod.setHideServiceFlag(Config.bHideServiceAddresses);

            return res;
        }
        /// <summary>
        /// Returns false at once if LoadResourceDll fails, before bRegistered is set and before the
        /// main frame is created; otherwise it returns true.
        /// </summary>
        public bool InitInstance()
        {
            ReadConfig();

            if (!LoadResourceDll())
                return false;

            if (Config.recordTelegram)
            {
                // File.Delete does not throw when the file is absent, so recording also works on a
                // first run.
                System.IO.File.Delete(Path.Combine(Config.strLogDir, new string(Config.telegramFilename)));
            }

            Config.bRegistered = true;

            GetUserInfo();

            var pFrame = new CMainFrame();
            m_pMainWnd = pFrame;

            LoadStdFonts();

            return true;
        }

        private void LoadStdFonts()
        {
        }

        private void GetUserInfo()
        {
        }

        private bool LoadResourceDll()
        {
            return true;
        }

        /// <summary>
        /// Sets only two settings: service addresses hidden and resource language English.
        /// </summary>
        private void ReadConfig()
        {
            Config.bHideServiceAddresses = true;
            Config.strResLanguage = Parameters.szRESENGLISH;
        }

        internal void SetMainWindow(object hwnd)
        {
            // hwnd must be a boxed IntPtr; unboxing any other type throws InvalidCastException.
            m_mainWindow = (IntPtr)hwnd;
        }

        /// <summary>
        /// new string takes the whole array, and only spaces are trimmed, not other characters.
        /// Matching is case-sensitive. For example, "  MELROVEX D " becomes "SE", while "SE D" is
        /// returned unchanged as "SE D".
        /// </summary>
        internal string verifyManufacturerNameDevice(char[] szManufacturerDevice)
        {
            var manufacturer = new string(szManufacturerDevice);
            manufacturer = manufacturer.TrimStart(' ');
            manufacturer = manufacturer.TrimEnd(' ');
            if (manufacturer == Parameters.szHERSTELLER_LANNEREL ||
                manufacturer == Parameters.szHERSTELLER_GALROTEC_D || manufacturer == Parameters.szHERSTELLER_MELROVEX_D ||
                manufacturer == Parameters.szHERSTELLER_GALROTEC || manufacturer == Parameters.szHERSTELLER_MELROVEX)
            {
                manufacturer = Parameters.szHERSTELLER_SE;
            }
            return manufacturer;
        }
        internal bool isLanguageChanged()
        {
            // Compares the saved data-model language with the current one; true when they differ.
            return Config.wDMLanguageSave != Config.wDMLanguage;
        }

        private enum LoadedFont
        {
            FONT_NONE = 0,
            FONT_STANDARD = 1,
            FONT_CYRILLIC = 2
        };
    }
}
