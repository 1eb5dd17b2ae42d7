/*
 * Exposes an SGEdit's text value, its resvTms attribute and its parent cast to SettingGroups, and
 * copies the element through Duplicate.
 */
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class SGEdit : SclElement
    {

        public string GetValue()
        {
            // XElement.Value joins the text of all descendants, not only the element's own text.
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        public string SclAresvTms
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_resvTms);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_resvTms, value);
            }
        }




        //Parent
        public SettingGroups GetSettingGroups()
        {
            // Null when there is no parent or the parent is not a SettingGroups.
            return GetParent() as SettingGroups;
        }



        /// <summary>
        /// The copy goes into the list of sclElement when given and is created under it;
        /// SGEdit has no child lists to reload.
        /// </summary>
        public SGEdit Duplicate(SclElement sclElement= null, SGEdit reference= null, SclPosition positionReference= SclPosition.After)
        {
            SGEdit SGEdit = null;

            SclElement parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                List<SclElement> sGEdits = parent.GetList(SclDef.SCL_E_SGEdit);
                if (sGEdits != null)
                {
                    // Deep copy of the XML; CreateAndAddToList then gets true for createXElement,
                    // and placement depends only on reference and positionReference.
                    XElement node = new XElement(GetXElement());
                    if (node != null)
                    {
                        SGEdit = CreateAndAddToList(parent, node, sGEdits, true, reference, positionReference, null, null);
                    }
                }
            }

            return SGEdit;
        }

    }
}
