/*
 * Holds a 61850 object reference as the chain IED, access point, logical device, LN0 or LN, DO and
 * nested SDOs, and can render it as a path string. Both constructors take the LN or LN0 and derive
 * the LNodeType, logical device, access point and IED by walking up from it, leaving the DA, BDA
 * and fc slots null.
 */
using SclMng.Core;
using System.Collections.Generic;
using System.Linq;

namespace SclMng.Plugin.Tr
{
    /// <summary>
    /// 61850 references management.
    /// </summary>
    public class Ref61850
    {
        /* hierarchy:
         * -Ied
         * -Ldevice
         * -Ln0 (or Ln)
         * -Do
         * -Sdo ...
         * -(Da)
         * -(Bda) ...
        */
        SclMng.Core.IED Ied;
        SclMng.Core.AccessPoint Ap;
        SclMng.Core.LDevice Ldevice;
        SclMng.Core.LN0 Ln0;
        SclMng.Core.LN Ln;
        SclMng.Core.LNodeType lNodeType;
        SclMng.Core.DO Do;
        SclMng.Core.SDO[] Sdo;
        SclMng.Core.DA Da;
        SclMng.Core.BDA[] Bda;
        string Fc;

        /// <summary>
        /// Exactly one of Ln and Ln0 is set; FormatDO uses whichever one is non-null.
        /// </summary>
        public Ref61850(SclMng.Core.LN ln, SclMng.Core.DO dO, List<SclMng.Core.SDO> lLevelSDO)
        {
            Ln0 = null;
            Ln = ln;
            lNodeType = ln.GetLinkedLNodeType();
            Ldevice = ln.GetLDevice();
            Ap = Ldevice.GetServer().GetAccessPoint();
            Ied = Ap.GetIED();
            Do = dO;
            // Copies the SDO chain into a new array, so later removals from the caller's list do
            // not change this reference.
            Sdo = lLevelSDO.ToArray();
            Da = null;
            Bda = null;
            Fc = null;
        }
        public Ref61850(SclMng.Core.LN0 ln0, SclMng.Core.DO dO, List<SclMng.Core.SDO> lLevelSDO)
        {
            Ln0 = ln0;
            Ln = null;
            lNodeType = ln0.GetLinkedLNodeType();
            Ldevice = ln0.GetLDevice();
            Ap = Ldevice.GetServer().GetAccessPoint();
            Ied = Ap.GetIED();
            Do = dO;
            Sdo = lLevelSDO.ToArray();
            Da = null;
            Bda = null;
            Fc = null;
        }

        /// <summary>
        /// Format a DataObject Ref 61850 for a LN/LN0
        /// </summary>
        public string FormatDO()
        {
            // For example, IED P1, ldInst LD0, LN name GGIO1, DO Ind4 and SDO chain [x] give
            // "P1LD0/GGIO1.Ind4.x".
            string lRef = Ied.SclAname + Ldevice.SclAinst + "/";
            string lnRef = null;
            if (Ln0 != null)
                lnRef = lRef + Ln0.Name;
            if (Ln != null)
                lnRef = lRef + Ln.Name;

            string doRef = lnRef + "." + Do.SclAname;
            foreach (SclMng.Core.SDO lDISdo in Sdo)
            {
                doRef += "." + lDISdo.SclAname;
            }
            return doRef;
        }
        public SclMng.Core.DOI GetDOI()
        {
            return null;
        }
    }
}
