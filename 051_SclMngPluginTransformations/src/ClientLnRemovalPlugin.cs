/*
 * Removes client logical node entries and their reservation markers from an IED's report control
 * data. TransformationUpdate first drops each ClientLN descendant whose aiedName equals the ICD
 * placeholder IED name, detaching it through its RptEnabled parent. It then drops Private elements
 * whose type mentions reserved clients, but only where they sit directly under an RptEnabled.
 * CanApplyTransformationUpdate limits the plugin to Edition 2 schema IEDs of undefined or system
 * range in the configuration category.
 */
using System;
using System.Linq;
using SclMng.Core;

namespace SclMng.Plugin.Transformations
{
    /// <summary>
    /// The plugin removes ClientLNs in the ICD elements
    /// </summary>
    public class ClientLnRemovalPlugin
       : SclMngTBase
    {
        /// <summary>
        /// Registers the plugin under reference 34.102, version 1.0, tied to the STD_USED origin,
        /// which is the only origin TransformationUpdate acts on.
        /// </summary>
        public ClientLnRemovalPlugin()
        {
            SclTransformationPluginReference ownReference = SclTransformationPluginReference.Build(34, 102); //34.102
            SclTransformationPluginVersion ownVersion = SclTransformationPluginVersion.Build(1, 0);
            SclTransformationPluginKey ownKey = SclTransformationPluginKey.Build(transformationPluginRef: ownReference, transformationPluginVersion: ownVersion);
            this.SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(pluginKey: ownKey, origin: SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.SCL_TRANSFORMATION_UPDATE_ORIGIN_STD_USED, name: "Px34xClientLNDel", description: "Remove ClientLN Elements from ICD");
        }

        public override bool TransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin, out bool useReverseTransformation, SclTransformationParameterS param = null)
        {
            bool res = true;
            useReverseTransformation = false; //default

            SclRoot root = ied.GetSCL().GetRoot();
            // Any other origin leaves the IED untouched and still reports success, with
            // useReverseTransformation false.
            if (origin == SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.SCL_TRANSFORMATION_UPDATE_ORIGIN_STD_USED)
            {
                //Remove clientLNs
                foreach (SclElement sclEl in ied.GetSclElemDescendants(SclDef.SCL_E_ClientLN))
                {
                    ClientLN el = (ClientLN)sclEl;
                    // ClientLNs bound to any other IED name are kept.
                    if (el.SclAiedName == SclDef.SCL_V_ICD_IEDNAME)
                    {
                        el.GetRptEnabled().RemoveClientLN(el);
                    }
                }

                //Remove Client LN reservations
                foreach (Private el in ied.GetSclElemDescendants(SclDef.SCL_E_Private))
                {
                    // This is a case-sensitive substring test, so any type containing the phrase
                    // qualifies; matches whose parent is not an RptEnabled are left in place.
                    if (el.SclAtype.Contains("of Reserved Client"))
                    {
                        RptEnabled rptE = el.GetParent() as RptEnabled;
                        if (rptE != null)
                            rptE.RemovePrivate(el);
                    }
                }
                res = true;
            }
            return res;
        }

        public override bool CanApplyTransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat)
        {
            bool canApply = false;
            canApply = PluginUtility.CheckSclSchemaVersion(ied: ied, v1: SclSchemaVersion.SclSchemeVersionEd2);
            if (canApply == true)
            {
                // True needs the schema check, the range check and the configuration category to
                // all hold; the first failing condition leaves the result false.
                canApply = PluginUtility.CheckIedRange(ied, new Core.SclDef.SCL_IED_RANGE[] { SclDef.SCL_IED_RANGE.Undefined, SclDef.SCL_IED_RANGE.System });
                if (canApply == true)
                {
                    if (transformationCat != SclTransformationDefinition.SCL_TRANSFORMATION_CAT.SCL_TRANSFORMATION_CAT_CONFIGURATION)
                    {
                        canApply = false;
                    }
                    else
                    {
                        canApply = true;
                    }
                }
            }
            return canApply;
        }

    }
}
