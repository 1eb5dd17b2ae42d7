/*
 * Marks system-editable values for import by setting valImport="true" on DAI elements. For the
 * STD_USED origin, TransformationUpdate scans the IED's raw XML for configurable-attribute Private
 * elements and splits each one's text into comma-separated dotted paths. It walks each path from a
 * DOI sibling of the Private, through SDI children, to the named DAI. Each DAI reached is updated
 * through AAddOrChange with the root's change-set value and a number from IncSclChangeSetNo.
 * CanApplyTransformationUpdate limits use to Edition 2 schema IEDs of undefined or system range in
 * the configuration category.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using SclMng.Core;

namespace SclMng.Plugin.Transformations
{
    /// <summary>
    /// The plugin adds valImport attributes to the DAIs listed in the configurable attributes
    /// Private elements of the IED, so that system editable values can be imported.
    /// </summary>
    public class ValImportAttributePlugin
       : SclMngTBase
    {
        /// <summary>
        /// Identity is reference 34.100, version 1.0, bound to the STD_USED origin.
        /// </summary>
        public ValImportAttributePlugin()
        {
            SclTransformationPluginReference ownReference = SclTransformationPluginReference.Build(34, 100); //34.100
            SclTransformationPluginVersion ownVersion = SclTransformationPluginVersion.Build(1, 0);
            SclTransformationPluginKey ownKey = SclTransformationPluginKey.Build(transformationPluginRef: ownReference, transformationPluginVersion: ownVersion);
            this.SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(pluginKey: ownKey, origin: SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.SCL_TRANSFORMATION_UPDATE_ORIGIN_STD_USED, name: "Px34xDAIvalImport", description: "Add valImport Attributes for system editable values");
        }

        /// <summary>
        /// True only when the Edition 2 schema check passes, the IED range is Undefined or System,
        /// and the category is configuration.
        /// </summary>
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


        public override bool TransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin, out bool useReverseTransformation, SclTransformationParameterS param = null)
        {
            bool res = true;
            useReverseTransformation = false; //default

            // Other origins change nothing and return true with useReverseTransformation false.
            if (origin == SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.SCL_TRANSFORMATION_UPDATE_ORIGIN_STD_USED)
            {
                SclRoot root = ied.GetSCL().GetRoot();
                // Only Private elements of type "FennoZa-ConfigurableAttributes" are read, from
                // anywhere in the given IED. Each one's text is a comma-separated list of
                // dotted paths below the element that holds the Private.
                var privates = (from el in ied.GetXElement().Descendants(SclDef.ns_scl + SclDef.SCL_E_Private)
                                where (string)el.Attribute("type") == "FennoZa-ConfigurableAttributes"
                                select el
                               );

                char[] split = { ',' };
                char[] dotSeperator = { '.' };
                foreach (XElement priv in privates)
                {
                    string val = priv.Value;
                    // Entries are not trimmed, so names must match the attribute values exactly,
                    // spaces included.
                    var productionValueList = val.Split(split);
                    foreach (var productionValue in productionValueList)
                    {
                        var valList = productionValue.Split(dotSeperator).ToList();
                        // A path needs both a DOI and a DAI, so single-segment entries are
                        // skipped, including empty ones from trailing commas.
                        if (valList.Count >= 2)
                        {
                            string doi = valList.First();
                            string dai = valList.Last();
                            // Everything between the first and last segment is an SDI chain. For
                            // "A.phsA.cVal.mag", doi is A, sdiList is [phsA, cVal] and dai is mag,
                            // while "Pos.stVal" gives an empty chain.
                            var sdiList = valList.GetRange(1, valList.Count - 2);
                            // DOIs are looked up among the Private's siblings, so the Private must
                            // sit inside the LN that owns them. When no DOI, or no DAI, matches,
                            // the entry is skipped.
                            var el1 = priv.Parent.Elements(SclDef.ns_scl + "DOI").Where(el => (string)el.Attribute("name") == doi);
                            if (el1.Count() > 0)
                            {
                                XElement found = el1.First();
                                // An SDI name with no match is passed over and the walk continues
                                // from the last matched element, so the DAI is then sought one
                                // level higher.
                                foreach (var sdi in sdiList)
                                {
                                    el1 = found.Elements(SclDef.ns_scl + "SDI").Where(el => (string)el.Attribute("name") == sdi);
                                    if (el1.Count() > 0)
                                        found = el1.First();
                                }
                                el1 = found.Elements(SclDef.ns_scl + "DAI").Where(el => (string)el.Attribute("name") == dai);
                                if (el1.Count() > 0)
                                {
                                    found = el1.First();
                                    // IncSclChangeSetNo is called once for each matched DAI,
                                    // including a DAI reached again by a duplicate entry.
                                    found.AAddOrChange(root.GetSclChangeSetValue(), root.IncSclChangeSetNo(), "valImport", "true");
                                }
                            }
                        }
                    }
                }
                res = true;
            }
            return res;
        }
    }
}
