using System;
using System.ComponentModel;
using System.IO;
using System.Xml.XPath;

namespace FPNLib {
    /// <summary>
    /// Exception class for the FPN Lib
    /// </summary>
    internal class cFPNException {
        /// <summary>
        /// Enumerated type to contain all custom exception codes
        /// </summary>
        public enum fpnErrorMessageCodes {
            /// <summary>
            /// Each member's value equals the number in its name, so codes stay 101 to 106 and can
            /// be matched by number; the Description text holds the readable message for each code.
            /// </summary>
            [Description("File not found exception")] fpnError101 = 101,
            [Description("Invalid path Exception")] fpnError102 = 102,            
            [Description("Invalid element exception")] fpnError103 = 103,
            [Description("Invalid attribute exception")] fpnError104 = 104,
            [Description("Cannot retrieve data at the path exception")] fpnError105 = 105,
            /// <summary>
            /// Only this member's Description text differs from its name, so display text must not
            /// be used to match codes.
            /// </summary>
            [Description("Cnvalid string format found in path exception")] fpnError106 = 106,
        }
    }
}
