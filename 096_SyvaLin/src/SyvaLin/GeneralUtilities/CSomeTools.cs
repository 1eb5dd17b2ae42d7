/*
 * Provides two helpers: one checks whether a serial port name is present on this machine, the
 * other loads the optional configuration file next to the executable into the static settings of
 * CRJVResources. ReadConfigFile reads the whole file, splits it into lines and passes each line to
 * parseCfgLine. parseCfgLine splits a line at '=' and sets the field matching the key; unknown
 * keys are ignored, and a key given twice keeps its last value. Settings read here steer later
 * behaviour, such as whether CLogFile writes a file, so ReadConfigFile must run before a CLogFile
 * create call for that setting to apply.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Net;
using System.Windows.Forms;

namespace SyvaLin.GeneralUtilities
{
    public class CSomeTools
    {
        /// <summary>
        /// The number is joined to COMPORTPREFIX, so 3 becomes "COM3".
        /// </summary>
        public bool isComPortAvailable(int iComPort)
        {
            string strComPort = CRJVResources.COMPORTPREFIX + iComPort.ToString();
            return isComPortAvailable(strComPort);
        }
        /// <summary>
        /// Compares exactly and case-sensitively with each name from SerialPort.GetPortNames.
        /// Returns true at the first match, and false when none match or no ports exist.
        /// </summary>
        public bool isComPortAvailable(string strComPort)
        {
            bool bRetval = false;
            string[] portNames = SerialPort.GetPortNames();
            foreach (string portName in portNames)
            {
                bRetval = portName == strComPort;
                if (bRetval)
                { break; }
            }
            return bRetval;
        }

        /// <summary>
        /// Returns SUCCESS on every path, including a missing file; the outcome shows only in the
        /// settings that were changed.
        /// </summary>
        public int ReadConfigFile()
        {
            int iRetval = (int)CRJVResources.SUCCESS;
            string workdir = Path.GetDirectoryName(Application.ExecutablePath);
            // A trailing backslash is added so the file name can be concatenated directly.
            if (!workdir.EndsWith("\\"))
            {
                workdir = workdir + "\\";
            }
            string cfgfilespec = workdir + CRJVResources.LOG_CFGFILENAME + CRJVResources.LOG_CFGFILEEXT;
            if (!File.Exists(cfgfilespec))
            { return iRetval; }

            StreamReader sr = new StreamReader(cfgfilespec);
            string strLine = sr.ReadToEnd();
            sr.Close();

            ArrayList cfgList = new ArrayList();
            if (!string.IsNullOrEmpty(strLine))
            {
                // Only "\r\n" separates lines, so a file with bare "\n" line ends is passed on as
                // one item; empty lines are dropped.
                cfgList.AddRange(strLine.Split(new string[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries));
            }
            foreach (string filename in cfgList)
            {
                parseCfgLine(filename);
            }
            return iRetval;
        }
        private void parseCfgLine(string strCfgItem)
        {
            // Whitespace is trimmed only around the whole line, so "WriteLogFile = YES" yields the
            // key "WriteLogFile ", which matches no case.
            strCfgItem = strCfgItem.Trim();
            string[] cfgItemSplitted = strCfgItem.Split('=');
            if (cfgItemSplitted.Count() == 0)
            { return; }
            // A line without '=' is ignored. With several '=' signs only the first two parts are
            // used, so "a=b=c" gives the value "b".
            if (cfgItemSplitted.Count() == 1)
            { return; }
            // Keys and the listed values are matched exactly and case-sensitively.
            switch (cfgItemSplitted[0])
            {
                case "IPAddressmode":
                    if (cfgItemSplitted[1] == "DEVADDR")
                    {
                        CRJVResources.m_IPAddressMode = CRJVResources.TenIPAddressMode.enIPAMdevaddr;
                    }
                    else if (cfgItemSplitted[1] == "FIXED")
                    {
                        CRJVResources.m_IPAddressMode = CRJVResources.TenIPAddressMode.enIPAMfixed;
                    }
                    break;
                case "IPAddress":
                    // The value is stored only when it parses as an IP address; on failure the
                    // previous address is kept.
                    try
                    {
                        IPAddress ipTest = IPAddress.Parse(cfgItemSplitted[1]);
                        CRJVResources.local_IPAddress = cfgItemSplitted[1];
                    }
                    catch (ArgumentNullException e)
                    {
                        string msg = "ArgumentNullException caught!!!"
                                        + ";Source : " + e.Source
                                        + ";Message : " + e.Message;
                    }
                    catch (FormatException e)
                    {
                        string msg = "FormatException caught!!!"
                                        + ";Source : " + e.Source
                                        + ";Message : " + e.Message;
                    }
                    catch (Exception e)
                    {
                        string msg = "Exception caught!!!"
                                        + ";Source : " + e.Source
                                        + ";Message : " + e.Message;
                    }
                    break;
                case "WriteLogFile":
                    // Only exactly "YES" turns logging on; any other value, including "yes", turns
                    // it off.
                    CRJVResources.local_bWriteLogFile = (cfgItemSplitted[1] == "YES") ? true : false;
                    break;
                case "LogFile":
                    // An empty value keeps the earlier log file name.
                    if (!string.IsNullOrEmpty(cfgItemSplitted[1]))
                    {
                        CRJVResources.local_strLogFileName = cfgItemSplitted[1];
                    }
                    break;
                case "ZMODEM_Logging":
                    CRJVResources.local_bZMODEMWriteLogFile = (cfgItemSplitted[1] == "YES") ? true : false;
                    break;
                case "ZMODEM_LogFileName":
                    // The result always lies in the temp directory: only the file name and
                    // extension are taken from the value, and each is replaced by the ZMODEM
                    // default when missing. For example, "D:\logs\zm.txt" gives the temp path plus
                    // "zm.txt", and "zm" gives the temp path plus "zm.log".
                    string workdir = Path.GetTempPath();
                    if (!workdir.EndsWith("\\"))
                    {
                        workdir = workdir + "\\";
                    }
                    // An empty value falls back to the default name in the temp directory.
                    if (string.IsNullOrEmpty(cfgItemSplitted[1]))
                    {
                        CRJVResources.local_strZMODEMLogFileName = workdir + CRJVResources.LOG_ZMODEMLOGFILE + CRJVResources.LOG_FILEEXT;
                        return;
                    }
                    string logFilePath = Path.GetDirectoryName(cfgItemSplitted[1]);
                    if(string.IsNullOrEmpty(logFilePath))
                    {
                        logFilePath = Path.GetDirectoryName(workdir);
                    }
                    string pathRoot = Path.GetPathRoot(logFilePath);
                    string directory = "";
                    if (logFilePath.StartsWith(pathRoot))
                    {
                        directory = logFilePath.Substring(pathRoot.Length, logFilePath.Length - pathRoot.Length);
                    }
                    else
                    {
                        directory = logFilePath;
                    }
                    if (!directory.EndsWith("\\"))
                    {
                        directory = directory + "\\";
                    }
                    if (string.IsNullOrEmpty(pathRoot))
                    {
                        pathRoot = Path.GetPathRoot(workdir);
                    }
                    string file = Path.GetFileNameWithoutExtension(cfgItemSplitted[1]);
                    string ext = Path.GetExtension(cfgItemSplitted[1]);
                    if (string.IsNullOrEmpty(file))
                    {
                        file = CRJVResources.LOG_ZMODEMLOGFILE;
                    }
                    if (string.IsNullOrEmpty(ext))
                    {
                        ext = CRJVResources.LOG_FILEEXT;
                    }
                    CRJVResources.local_strZMODEMLogFileName = workdir + file + ext;
                    try
                    {
                        bool bExists = Directory.Exists(Path.GetDirectoryName(CRJVResources.local_strZMODEMLogFileName));
                    }
                    catch (Exception ex)
                    {
                        // The stored name is cleared if the directory check throws.
                        CRJVResources.local_strZMODEMLogFileName = "";
                    }
                    break;
                case "ZMODEM_LogMode":
                    // HEX, DEC and ASCII map to 0, 1 and 2; MIXED and any unknown value map to 3.
                    if (cfgItemSplitted[1] == "HEX")
                    {
                        CRJVResources.local_iZMODEMLogMode = 0;
                    }
                    else if (cfgItemSplitted[1] == "DEC")
                    {
                        CRJVResources.local_iZMODEMLogMode = 1;
                    }
                    else if (cfgItemSplitted[1] == "ASCII")
                    {
                        CRJVResources.local_iZMODEMLogMode = 2;
                    }
                    else if (cfgItemSplitted[1] == "MIXED")
                    {
                        CRJVResources.local_iZMODEMLogMode = 3;
                    }
                    else
                    {
                        CRJVResources.local_iZMODEMLogMode = 3;
                    }
                    break;
                default:
                    break;
            }
        }
    }
}
