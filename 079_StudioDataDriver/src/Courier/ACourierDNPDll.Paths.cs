using System;
using System.IO;
using System.Runtime.InteropServices;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// The data models folder and the model checks of the DNP bridge.
    /// </summary>
    public partial struct ACourierDNPDll
    {
        /// <summary>
        /// Hands the DNP data models folder under the install directory to the bridge. Returns -1
        /// for a null directory, else the bridge's result.
        /// </summary>
        public static unsafe int SetDataModelsPath(string sInstallDirPath)
        {
            if (sInstallDirPath == null)
            {
                return -1;
            }
            string sDnpPath = Path.Combine(sInstallDirPath, ACourierDll.CourierSnRDnpDataModelsDir);
            ADll.CheckDirectory(sDnpPath);
            sbyte* pName = (sbyte*)Marshal.StringToHGlobalAnsi("DataModelsPath");
            sbyte* pValue = (sbyte*)Marshal.StringToHGlobalAnsi(sDnpPath);
            int iResult = CourierDnpSetGlobalOnline(pName, pValue);
            Marshal.FreeHGlobal((System.IntPtr)pName);
            Marshal.FreeHGlobal((System.IntPtr)pValue);
            return iResult;
        }

        public static unsafe int CourierDnpStoreData(int lFileId, IntPtr pFullFilePath)
        {
            return CourierDnpStoreData(lFileId, (sbyte*)pFullFilePath);
        }

        public static unsafe int CourierDnpNewFileEx(IntPtr typeName, IntPtr modelName, IntPtr language)
        {
            return CourierDnpNewFileEx((sbyte*)typeName, (sbyte*)modelName, (sbyte*)language);
        }

        public static unsafe int CourierDnpPerformComparison(int lFileId, IntPtr pathToTheComparedFile, IntPtr reportFilePath)
        {
            return CourierDnpPerformComparison(lFileId, (char*)pathToTheComparedFile, (char*)reportFilePath);
        }

        public static unsafe bool CourierIsDNP3Protocol(string modelNumber)
        {
            fixed (char* pModel = modelNumber)
            {
                return CourierIsDNP3Protocol(pModel);
            }
        }
    }
}
