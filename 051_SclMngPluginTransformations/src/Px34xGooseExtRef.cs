/*
 * Adds GOOSE ExtRef inputs that an IED's external-signal table lists but its logical nodes lack.
 * For the STD_USED origin, and only when the root yields a single-IED SCL, TransformationUpdate
 * hands the IED's first access point to AddMissingExtRefS. That method queries the bound external
 * signals by IED and access point name and finds each target LN by LDevice inst and LN name. It
 * then either retags an existing ExtRef with the same intAddr as GOOSE or creates one, adding an
 * Inputs element when the LN has none. Processing stops at the first signal whose LN or ExtRef
 * cannot be produced.
 */
using SCLLib;
using System;
using System.Linq;
using System.Xml.Linq;
using SclMng.Core;

namespace SclMng.Plugin.Transformations
{
    /// <summary>
    /// The plugin adds missing extRefs to the specified document. 
    /// The missing ExtRefs are specified in the GOOSE External Signals table of the IED
    /// </summary>
    public class Px34xGooseExtRef
       : SclMngTBase
    {
        /// <summary>
        /// Identity is reference 34.101, version 1.0, bound to the STD_USED origin.
        /// </summary>
        public Px34xGooseExtRef()
        {
            SclTransformationPluginReference ownReference = SclTransformationPluginReference.Build(34, 101); //34.101
            SclTransformationPluginVersion ownVersion = SclTransformationPluginVersion.Build(1, 0);
            SclTransformationPluginKey ownKey = SclTransformationPluginKey.Build(transformationPluginRef: ownReference, transformationPluginVersion: ownVersion);
            this.SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(pluginKey: ownKey, origin: SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.SCL_TRANSFORMATION_UPDATE_ORIGIN_STD_USED, name: "Px34xGooseExtRef", description: "Add missing ExtRef");
        }

        static public readonly string SCL_V_IED_type_FennoZa_BindableType_ref_old = "FennoZa-BindableSignals";
        static public readonly string SCL_V_IED_type_FennoZa_BindableType_ref_new = "VIP-Configured";

        public override bool TransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin, out bool useReverseTransformation, SclTransformationParameterS param = null)
        {
            bool res = true;
            useReverseTransformation = false; //default

            if (origin == SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.SCL_TRANSFORMATION_UPDATE_ORIGIN_STD_USED)
            {
                // Without a single-IED SCL nothing is changed and res stays true.
                if (ied.GetRoot().GetSingleIEDScl() != null)
                {
                    // Only the first access point is used; ElementAt throws if the IED has none.
                    res = AddMissingExtRefS(ied.GetAccessPoints().ElementAt(0) as AccessPoint);
                }
            }
            return res;
        }

        /// <summary>
        /// Returns true when the query yields null or every listed signal is resolved. Otherwise it
        /// returns false, signals after the failing one are not processed, and changes already made
        /// stay in the document.
        /// </summary>
        private bool AddMissingExtRefS(AccessPoint ap)
        {
            bool res = true;

            cExternalBoundSignal[] exts = null;
            LN ln = null;
            exts = ap.GetRoot().GetXpathQuery().GetGosExternalSignalsEd2(ap.GetIED().SclAname, ap.SclAname);
            if (exts != null)
            {
                foreach (cExternalBoundSignal ext in exts)
                {
                    ln = FindLn(ap, ext.LDName.Inst, ext.LNName.SCL_name);
                    if (ln != null)
                    {
                        // A non-null ExtRef means this signal is done; falling through means
                        // either the LN or the ExtRef could not be obtained.
                        if (AddMissingExtRef(ln, ext.ExtRef.InternalAddress) != null)
                        { continue; }
                    }
                    res = false;
                    break;
                }
            }
            return res;
        }

        /// <summary>
        /// Keeps at most one ExtRef per intAddr on the LN. An existing one found by FindExtRef has
        /// only its serviceType overwritten with the GOOSE value, and its other attributes are left
        /// as they were.
        /// </summary>
        private ExtRef AddMissingExtRef(LN ln, string extRefIntAddr)
        {
            ExtRef exRef = null;

            exRef = FindExtRef(ln, extRefIntAddr);
            if (exRef == null)
            {
                exRef = AddExtRef(ln, extRefIntAddr, SclDef.SCL_ServiceType.GOOSE);
            }
            else
            {
                exRef.SclAserviceType = SclDef.SCL_ServiceType_value[SclDef.SCL_ServiceType.GOOSE];
            }
            return exRef;
        }

        /// <summary>
        /// Returns null only when ln is null; the new element is built in the SCL namespace and
        /// carries just intAddr and serviceType.
        /// </summary>
        private ExtRef AddExtRef(LN ln, string intAddr, SclDef.SCL_ServiceType serviceType)
        {
            ExtRef exRef = null;
            Inputs inputs = null;

            if (ln != null)
            {
                inputs = ln.GetInputs();
                XElement xEl = new XElement(SclDef.ns_scl + SclDef.SCL_E_ExtRef,
                            new XAttribute(SclDef.SCL_A_intAddr, intAddr),
                            new XAttribute(SclDef.SCL_A_serviceType, SclDef.SCL_ServiceType_value[serviceType])
                            );
                // An LN without Inputs gets an empty one first, since the ExtRef is appended
                // through the Inputs object.
                if (inputs == null)
                {
                    XElement xInputs = new XElement(SclDef.ns_scl + SclDef.SCL_E_Inputs);
                    inputs = (Inputs)ln.AddInputs(xInputs);
                }
                exRef = inputs.AddExtRef(xEl);
            }
            return exRef;
        }

        private LN FindLn(AccessPoint ap, string ldName, string lnName)
        {
            LN ln = null;

            // Searches all LN descendants of the access point and skips LNs with no owning
            // LDevice; when several match inst and name, the first one returned is used.
            var lns = from se in ap.GetSclElemDescendants(SclDef.SCL_E_LN)
                      where ((se as LN).GetLDevice() != null && (se as LN).GetLDevice().SclAinst == ldName && (se as LN).Name == lnName)
                      select se;

            if (lns.Count() >= 1)
            {
                ln = lns.First() as LN;
            }

            return ln;
        }

        private ExtRef FindExtRef(LN ln, string intAddr)
        {
            ExtRef fExRef = null;

            // Matches on exact intAddr among all ExtRef descendants of the LN; with duplicates
            // only the first returned is updated.
            var extRefs = from se in ln.GetSclElemDescendants(SclDef.SCL_E_ExtRef)
                          where ((se as ExtRef).SclAintAddr == intAddr)
                          select se;

            if (extRefs.Count() >= 1)
            {
                fExRef = extRefs.First() as ExtRef;
            }

            return fExRef;
        }

        public override bool CanApplyTransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat)
        {
            bool canApply = false;
            canApply = PluginUtility.CheckSclSchemaVersion(ied: ied, v1: SclSchemaVersion.SclSchemeVersionEd2);
            if (canApply == true)
            {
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
