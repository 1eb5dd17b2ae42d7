/*
 * Retypes control data objects across an IED. For every LN of every logical device on the server
 * of the IED's first access point, each DO of the linked LNodeType is checked. A DO whose linked
 * DOType has cdc DPC is set to DPC_CONTROL, and one with cdc SPC is set to SPC_CONTROL_NS. Other
 * DOs, and LNs or DOs whose type does not resolve, are left unchanged. No parameters are used,
 * ValidateParameterS accepts anything, and the update always reports success.
 */
using System;
using System.Collections.Generic;

using System.Linq;

using NLog;
using SclMng.Core;

namespace SclMng.Plugin.Tr
{
    public class Px4xXCBRPos : SclMngTBase
    {



        private static Logger logger = LogManager.GetCurrentClassLogger();

        public Px4xXCBRPos()
        {
            SclTransformationPluginReference transformationPluginReference = SclTransformationPluginReference.Build(1, 206);
            SclTransformationPluginVersion transformationPluginVersion = SclTransformationPluginVersion.Build(1, 0);
            SclTransformationPluginKey transformationKey = SclTransformationPluginKey.Build(transformationPluginReference, transformationPluginVersion);

            // Registers reference 1/206, version 1.0 and the custom-parameter origin, plus the
            // name and description shown for it.
            SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(transformationKey, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.CUSTOM_PARAM, "Px4xControl", "Change DoType associated with DO with cdc DPC or SPC");
        }

        private bool GoPx4xSetXCBR_Pos_DOtype(IED ied)
        {
            bool status = true;
            List<AccessPoint> lstAccessPoint = ied.GetAccessPoints().ToList();
            // First() throws when the IED has no access point, and the servers of any further
            // access points are never visited.
            Server serv = lstAccessPoint.First().GetServer();
            List<LDevice> lstLdev = serv.GetLDevices().ToList();

            foreach (LDevice ldev in lstLdev)
            {
                string ldRef = ied.SclAname + ldev.SclAinst + "/";
                foreach (LN ln in ldev.GetLNs())
                {
                    string lnPath = ldRef + ln.Name;
                    LNodeType lntype = ln.GetLinkedLNodeType();
                    if (lntype != null)
                    {
                        // DOs belong to the LNodeType, so a type shared by several LNs is changed
                        // once for all of them and revisited once per LN. Each revisit either
                        // writes the same fixed value again or is skipped.
                        foreach (DO doi in lntype.GetDOs())
                        {

                            DOType dotype = doi.GetLinkedDOType();
                            if (dotype != null)
                            {
                                // cdc is compared with the enum member's name, so a DOType whose
                                // cdc is the text DPC matches SclDef.SCL_CDC.DPC.
                                if (dotype.SclAcdc == System.Enum.GetName(typeof(SclDef.SCL_CDC), SclDef.SCL_CDC.DPC))
                                {
                                    doi.SclAtype = "DPC_CONTROL";
                                }
                                else if (dotype.SclAcdc == System.Enum.GetName(typeof(SclDef.SCL_CDC), SclDef.SCL_CDC.SPC))
                                {
                                    doi.SclAtype = "SPC_CONTROL_NS";
                                }
                                //else do nothing
                            }
                        }
                    }
                }
            }

            return status;
        }

        #region public Method SclMngTBase implementation
        public override bool ValidateParameterS(SclTransformationParameterS parameters)
        {

            return true;
        }

        public override bool TransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin, out bool useReverseTransformation, SclTransformationParameterS param = null)
        {
            useReverseTransformation = false;
            return GoPx4xSetXCBR_Pos_DOtype(
                ied
                );
        }


        /// <summary>
        /// The result is the Edition 1 schema check alone; the category argument is never used.
        /// </summary>
        public override bool CanApplyTransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat)
        {
            bool status = false;
            // check SCL Version
            status = PluginUtility.CheckSclSchemaVersion(ied, SclSchemaVersion.SclSchemeVersionEd1);

            if (status == true)
            {
                status = true;
            }
            return status;
        }

        #endregion

    }
}
