/*
 * Deletes matching Private elements anywhere under the SCL element, during TransformationStart
 * rather than in a per-IED update. The constructor registers the plugin identity.
 * TransformationStart keeps the root and runs the deletion only when the schema is edition 1 and
 * the category is add-data; otherwise it returns false. Each deleted element is recorded through
 * SclOperation.ERemove under the root's change-set value, with a newly incremented change-set
 * number.
 */
using System.Linq;

using NLog;

using SclMng.Core;
using SclMng.Plugin;
namespace SclMng.Plugin.Tr //[Frontend]SCL transformation sample{ GEA remove private}
{
    /// <summary>
    /// Plugin that removes every Private element whose type starts with "JaldeMex-SET-" from the
    /// whole SCL document, in one pass during the start of an add-data transformation.
    /// </summary>
    public class GEAPRrivateDel : SclMngTBase
    {
        public GEAPRrivateDel()
        {
            SclTransformationPluginReference plgRef = SclTransformationPluginReference.Build(1, 200);
            SclTransformationPluginVersion plgVers = SclTransformationPluginVersion.Build(1, 0);
            SclTransformationPluginKey plgKey = SclTransformationPluginKey.Build(plgRef, plgVers);
            SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(plgKey,
                (SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN)(1),
                "GEAPRrivateDel",
                "RemoveGEAPrivateFromScl"
                );
        }
        SclRoot SclRoot_ = null;
        string NoSclStream = null;
        void GoGEAPRrivateDel()
        {
           
            // The whole document is searched, not just DataTypeTemplates. The matches are copied
            // into a list so that removing elements does not disturb the lazy Descendants walk.
            foreach (System.Xml.Linq.XElement el in ((SclElement)SclRoot_.GetSCL()).GetXElement().Descendants(SclDef.ns_scl + SclDef.SCL_E_Private).Where(el => ((string)el.Attribute("type")).StartsWith("JaldeMex-SET-")).ToList<System.Xml.Linq.XElement>())
            {
                // Every removed Private takes its own change-set number, so three matches advance
                // the counter by three.
                SclOperation.ERemove(el, SclRoot_.GetSclChangeSetValue(), SclRoot_.IncSclChangeSetNo());
            }
        }
        public override bool TransformationStart(SclRoot sclRoot, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN updateOrigin, SclTransformationParameterS param = null)
        {
            SclRoot_ = sclRoot;
            NoSclStream = SclTransformationPluginId_.FriendlyName;

            // The schema check comes first; the category is tested only after it passes.
            bool ret = (PluginUtility.CheckSclSchemaVersion(sclRoot, SclSchemaVersion.SclSchemeVersionEd1) != true) ? false : true;
            if (ret != false)
            {
                // A category other than add-data returns false before any Private element is
                // touched.
                if (transformationCat != SclTransformationDefinition.SCL_TRANSFORMATION_CAT.SCL_TRANS_CAT_ADD_DATA)
                    ret = false;
                else
                    GoGEAPRrivateDel();
            }
            return ret;
        }
    }
}
