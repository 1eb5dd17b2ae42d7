/*
 * Exposes scanning as a MarshalByRefObject. Scan takes the first scanner that ScannerManager
 * reports and runs it, passing the path through as the save location.
 */
using VelraBex.Common.Common.Utils;
using System;
using System.Linq;

namespace VelraBex.Common.DataTypes
{
    [Serializable]
    public class ScannerIsolationFacade : MarshalByRefObject
    {
        private ScannerManager ScannerManager { get; }
        
        public ScannerIsolationFacade()
        {
            ScannerManager = new ScannerManager();
        }

        private ScannerDevice GetSystemScanner()
        {
            return ScannerManager
                .GetSystemScanners()
                .FirstOrDefault();
        }

        public ScanResult Scan(bool saveToFile, string logsPath)
        {
            // When no scanner is found, this returns null rather than ScanResult.DeviceNotFound.
            return GetSystemScanner()?
                .Scan(saveToFile, logsPath);
        }
    }
}
