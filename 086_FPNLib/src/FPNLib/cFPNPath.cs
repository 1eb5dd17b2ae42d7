/*
 * Parses a slash-separated node path into logical device, logical node prefix, class and instance,
 * and data object name, leaving missing parts as empty strings.
 */
using System;

namespace FPNLib {
    public class cFPNPath {
        #region properties

        public string LogicalDeviceName { get; set; }
        public string LogicalNodePrefix { get; set; }
        public string LogicalNodeClassName { get; set; }
        public string LogicalNodeInstance { get; set; }
        public string DataObjectName { get; set; }

        #endregion

        /// <summary>
        /// Private, so instances come only from GetPathObject, with every part starting empty.
        /// </summary>
        private cFPNPath() {
            LogicalDeviceName = string.Empty;
            LogicalNodePrefix = string.Empty;
            LogicalNodeClassName = string.Empty;
            LogicalNodeInstance = string.Empty;
            DataObjectName = string.Empty;
        }

        public static cFPNPath GetPathObject(string nodePath) {
            if (string.IsNullOrEmpty(nodePath)) {
                throw new ArgumentNullException("nodePath is empty");
            }

            cFPNPath fpnPath = new cFPNPath();
            // Example: 'LD1/Q1:XCBR:1/Pos' gives LD 'LD1', prefix 'Q1', class 'XCBR', instance '1'
            // and DO 'Pos'; segments after the third are ignored.
            string[] objectPathParts = nodePath.Split('/');

            //first element is LD
            fpnPath.LogicalDeviceName = objectPathParts[0];

            //has only 1 element
            if (objectPathParts.Length == 1) {
                return fpnPath;
            }

            //second element is LN
            string[] lnPathParts = objectPathParts[1].Split(':');

            // The LN segment needs exactly two colons; an empty prefix is written as ':XCBR:1'.
            if (lnPathParts.Length != 3) {
                throw new ArgumentException("logical node should be made of 3 parts");
            }

            fpnPath.LogicalNodePrefix = lnPathParts[0];
            fpnPath.LogicalNodeClassName = lnPathParts[1];
            fpnPath.LogicalNodeInstance = lnPathParts[2];

            //has only 2 elements
            if (objectPathParts.Length == 2) {
                return fpnPath;
            }

            //third element is DO
            fpnPath.DataObjectName = objectPathParts[2];

            return fpnPath;
        }
    }
}
