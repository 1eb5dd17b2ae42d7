/*
 * Removes the iedType attribute from every LNodeType element under DataTypeTemplates, in a single
 * pass at transformation start rather than per IED. The constructor builds the plugin identity
 * from a reference, a version and a friendly name. TransformationStart keeps the root, checks for
 * an edition 1 schema and the add-data category, and only then runs the removal. Each removed
 * attribute is logged as its own change under the root's change-set value.
 */
using System.Linq;

using NLog;

using SclMng.Core;
using SclMng.Plugin;
namespace SclMng.Plugin.Tr
{
    public class Attr_iedTypeDel : SclMngTBase
    {
        public Attr_iedTypeDel()
        {
            SclTransformationPluginReference plgRef = SclTransformationPluginReference.Build(1, 201);
            SclTransformationPluginVersion plgVers = SclTransformationPluginVersion.Build(1, 0);
            SclTransformationPluginKey plgKey = SclTransformationPluginKey.Build(plgRef, plgVers);
            SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(plgKey,
                (SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN)(1),
                "Attr_iedTypeDel",
                "remove attribute iedType from LNodeType"
                );
        }
        SclRoot SclRoot_ = null;
        string NoSclStream = null;
        void GoAttr_iedTypeDel()
        {

            // The matches are copied into a list first, so the removals start only after the query
            // has finished walking the tree.
            foreach (System.Xml.Linq.XElement el in ((SclElement)SclRoot_.GetSCL().GetDataTypeTemplates()).GetXElement()
                .Descendants(SclDef.ns_scl + SclDef.SCL_E_LNodeType).Where(el => el.Attribute(SclDef.SCL_A_iedType) != null).ToList<System.Xml.Linq.XElement>())
            {
                // IncSclChangeSetNo gives each removal its own change-set number, so n stripped
                // attributes advance the counter by n.
                SclOperation.ARemove(el, SclRoot_.GetSclChangeSetValue(), SclRoot_.IncSclChangeSetNo(), SclDef.SCL_A_iedType );
            }
        }
        public override bool TransformationStart(SclRoot sclRoot, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN updateOrigin, SclTransformationParameterS param = null)
        {
            SclRoot_ = sclRoot;
            NoSclStream = SclTransformationPluginId_.FriendlyName;

            bool ret = (PluginUtility.CheckSclSchemaVersion(sclRoot, SclSchemaVersion.SclSchemeVersionEd1) != true) ? false : true;
            if (ret != false)
            {
                // With an edition 1 schema but any other category, the method returns false and
                // leaves the document unchanged.
                if (transformationCat != SclTransformationDefinition.SCL_TRANSFORMATION_CAT.SCL_TRANS_CAT_ADD_DATA)
                    ret = false;
                else
                    GoAttr_iedTypeDel();
            }
            return ret;
        }
    }
}
