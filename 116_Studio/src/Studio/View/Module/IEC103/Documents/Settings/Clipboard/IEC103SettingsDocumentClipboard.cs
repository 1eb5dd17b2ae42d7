/*
 * Decides whether one IEC 103 setting may be pasted onto another, and carries out that paste for
 * the settings document clipboard. CompareSetting first checks type, enabled state and range. It
 * then either hands the four logic-style types to a comparison of logic-item counts, or compares
 * unit and index-string counts for the others. CopySetting repeats the basic guards and copies the
 * blocked state. It then picks a copy path by type: whole index or logic-item selections, an index
 * found from the source's value text, or the raw value, and the description last. The CanCopy
 * helpers and CheckPossibleLogicItemsVisibility test whether the items selected in the source have
 * the same visibility in the destination.
 */
namespace Studio.View.Module.IEC103.Documents.Settings.Clipboard
{
    using Studio.View.Module.Document.SettingsDocumentClipboards;
    using Studio.Data.Driver;
    using IEC103DotNetDriver.File.Iec103.TypedSettings;
    using IEC103DotNetDriver.File.Iec103;
    using System.Collections.Generic;
    using System.Linq;

    public class IEC103SettingsDocumentClipboard : SettingsDocumentClipboard
    {
        #region Constructors & Destructors

        public IEC103SettingsDocumentClipboard()
            : base()
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Fixed at true for IEC 103 documents, whatever the setting's device type or model.
        /// </summary>
        public override bool IgnoreDeviceTypeAndModel
        {
            get
            {
                return true; 
            }
        }
        #endregion

        #region Methods

        #region Any

        /// <summary>
        /// Returns false at the first mismatch, checking the shared attributes before any
        /// type-specific ones. Example: two ConfigTab settings with equal enabled state and range
        /// and 4 possible logic items each return true without their unit or IndexStrings ever
        /// being looked at.
        /// </summary>
        public override bool CompareSetting(ISetting destination, ISetting source)
        {
            if (destination == null || source == null) 
            {
                return false; 
            } 

            if (destination.Type != source.Type) 
            {
                return false;
            }

            if (destination.Enabled != source.Enabled)
            {
                return false;
            }

            if (destination.MinValue != source.MinValue || destination.MaxValue != source.MaxValue)
            {
                return false;
            }
            
            // For these four types the result comes only from the logic-item count comparison, so
            // the unit and IndexStrings checks below are never reached; FourLogicItem reuses the
            // LogicItem comparison.
            if (destination.Type == ISetting.tagDataType.ConfigTab)
            {
                return this.CompareConfigTab(destination, source);
            }
            else if(destination.Type == ISetting.tagDataType.LogicItem)
            {
                return this.CompareLogic(destination, source);
            }
            else if (destination.Type == ISetting.tagDataType.LogicORItem)
            {
                return this.CompareLogicOred(destination, source);
            }
            else if (destination.Type == ISetting.tagDataType.FourLogicItem)
            {
                return this.CompareLogic(destination, source);
            }


            // Unit only matters if at least one side is visible, so two hidden settings with
            // different units still match.
            if (source.Visible || destination.Visible)
            {
                if (destination.Unit != source.Unit) 
                {
                    return false;
                }
            }

            // A null IndexStrings counts as zero entries, so a null list matches an empty one but
            // not a list with entries.
            int destSize = 0;
            int sourceSize = 0;
            if (destination.IndexStrings != null)
            {
                destSize = destination.IndexStrings.Count;
            }
            if (source.IndexStrings != null)
            {
                sourceSize = source.IndexStrings.Count;
            }

            if (destSize != sourceSize)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Only IEC 103 settings can match here; if either side is another ISetting the comparison
        /// fails, and otherwise only the number of possible logic items is compared, not which are
        /// selected.
        /// </summary>
        private bool CompareConfigTab(ISetting destination, ISetting source)
        {
            AIec103Setting iecSource = source as AIec103Setting;
            AIec103Setting iecDestination = destination as AIec103Setting;

            if (iecSource == null || iecDestination == null)
            {
                return false;
            }

            return (iecDestination.IndexStrings_AsPossibleLogicItems().Count == iecSource.IndexStrings_AsPossibleLogicItems().Count);
        }

        /// <summary>
        /// Same rule as the ConfigTab comparison: both must be IEC 103 settings with equally long
        /// possible-logic-item lists.
        /// </summary>
        private bool CompareLogicOred(ISetting destination, ISetting source)
        {
            AIec103Setting iecSource = source as AIec103Setting;
            AIec103Setting iecDestination = destination as AIec103Setting;

            if (iecSource == null || iecDestination == null)
            {
                return false;
            }

            return (iecDestination.IndexStrings_AsPossibleLogicItems().Count == iecSource.IndexStrings_AsPossibleLogicItems().Count);
        }

        /// <summary>
        /// Used for both LogicItem and FourLogicItem; equal possible-logic-item counts are enough
        /// for a match.
        /// </summary>
        private bool CompareLogic(ISetting destination, ISetting source)
        {
            AIec103Setting iecSource = source as AIec103Setting;
            AIec103Setting iecDestination = destination as AIec103Setting;

            if (iecSource == null || iecDestination == null)
            {
                return false;
            }
            return (iecDestination.IndexStrings_AsPossibleLogicItems().Count == iecSource.IndexStrings_AsPossibleLogicItems().Count);
        }

        /// <summary>
        /// Returns false and changes nothing if both arguments are the same instance, either is
        /// null, the types differ or either side is disabled; once past those guards it always
        /// returns true, even if a type-specific copy helper leaves the value untouched.
        /// </summary>
        public override bool CopySetting(ISetting destination, ISetting source)
        {
            // verifieer tout d'abord que il ne s'agit pas de la meme ligne et que les types sont les memes
            if (source == destination)
            {
                return false;
            }

            if (destination == null || source == null)
            {
                return false;
            }

            if (destination.Type != source.Type)
            {
                return false;
            }
            //le setting destination doit etre visible , sinon cella generera un warning de non verification de visibility au validator
            if (!destination.Enabled)
            {
                return false;
            }
            //source doit etre visible != visibility est pour whatItisomething
            if (!source.Enabled)
            {
                return false;
            }

            // on doit copier le value blocked status
            AIec103Setting iecSrc = source as AIec103Setting;
            AIec103Setting iecDst = destination as AIec103Setting;
            // Done before the type dispatch so the blocked flag follows the source for every type,
            // but only when both are IEC 103 settings, the flags differ and the destination
            // reports CanBlock; otherwise the destination keeps its own flag.
            if (iecSrc != null && iecDst != null && iecSrc.ValueBlocked != iecDst.ValueBlocked)
            {
                if (iecDst.CanBlock)
                {
                    iecDst.ValueBlocked = iecSrc.ValueBlocked;
                }
            }

            if (destination.Type == ISetting.tagDataType.ConfigTab)
            {
                this.CopyConfigTab(destination, source);
            }
            else if (destination.Type == ISetting.tagDataType.LogicItem)
            {
                this.CopyLogic(destination, source);
            }
            else if (destination.Type == ISetting.tagDataType.LogicORItem)
            {
                this.CopyLogicOred(destination, source);
            }
            else if (destination.Type == ISetting.tagDataType.FourLogicItem)
            {
                this.CopyLogic(destination, source);
            }
            else if (destination.IndexStrings !=null && destination.IndexStrings.Count >0)
            {
                // For enumerated settings the destination gets the position of the source's value
                // text, not the text itself. Both sides are trimmed before comparing. Example:
                // source IndexStrings ["Off", "On"] with Value " On" gives value "1". When no
                // entry matches, the raw source text is copied instead.
                string value = null;
                int counter = 0;
                foreach (string str in source.IndexStrings)
                {
                    if (str.Trim() == source.Value.Trim())
                    {
                        value = counter.ToString();
                        break;
                    }
                    counter++;
                }
                if (value == null)
                {
                    destination.Value = source.Value;
                }
                else
                {
                    destination.Value = value;
                }
            }
            else
            {
                destination.Value = source.Value;
            }

            // Reached on every path that passes the guards, so the description is copied for all
            // types.
            destination.Description = source.Description;

            return true;
        }

        // le cas de ConfigTab est un cas special
        // avec la CEI103 le Configtab ne possede pas de l'atribut "Base"
        // ce qui nous indique la valeur 'normalized' du setting
        // normalement cette valeur sert pour copier uniquement le numero index du setting, de cette maniere
        // on evite de copier les valeurs cachees
        // le cas non normalise, (la source ou destination ne sont pas normalises
        // la copie est fait directement, mais l'etat visible ou non 
        // du setting il faut le verifier avant, comparing le nombre de valeurs 
        // dans son attribut IndexStrings
        private void CopyConfigTab(ISetting destination, ISetting source)
        {
            // Replaces the whole index selection at once; if either side is not an IEC 103 setting
            // nothing is copied, and the caller still reports success.
            AIec103Setting iecSource = source as AIec103Setting;
            AIec103Setting iecDestination = destination as AIec103Setting;

            if (iecSource == null || iecDestination == null)
            {
                return;
            }

            iecDestination.ValueByIndex = iecSource.ValueByIndex;
        }

        private void CopyLogicOred(ISetting destination, ISetting source)
        {
            // Logic-ORed settings are copied the same way as ConfigTab, through ValueByIndex.
            AIec103Setting iecSource = source as AIec103Setting;
            AIec103Setting iecDestination = destination as AIec103Setting;

            if (iecSource == null || iecDestination == null)
            {
                return;
            }

            iecDestination.ValueByIndex = iecSource.ValueByIndex;

        }

        private void CopyLogic(ISetting destination, ISetting source)
        {
            // Serves both LogicItem and FourLogicItem, copying the list of selected logic items
            // rather than plain indexes.
            AIec103Setting iecSource = source as AIec103Setting;
            AIec103Setting iecDestination = destination as AIec103Setting;

            if (iecSource == null || iecDestination == null)
            {
                return;
            }

            iecDestination.ValueByLogicItemList = iecSource.ValueByLogicItemList;
        }

        private bool CanCopyConfigTab(ISetting destination, ISetting source)
        {
            // Both sides must be Iec103DpConfigTabSetting with equally long possible-item lists.
            // Only the first selected source index is checked: if ValueByIndex starts with 2, item
            // 2's visibility must agree in both lists. The source's index is used on the
            // destination list too, which the equal-count check makes comparable.
            bool result = true;

            // atribut visible de configTab
            // les atributs LogicItemList, ou FourLogicItems ne sont pas pris en compte
            // pour comparer les atributs visible d'un Setting
           
            Iec103DpConfigTabSetting setSrc = source as Iec103DpConfigTabSetting;
            Iec103DpConfigTabSetting setDst;
            if (setSrc != null)
            {
                setDst = destination as Iec103DpConfigTabSetting;
                if (setDst == null)
                {
                    return false;
                }
            }
            else
            {
                return false;
            }

            if (setDst.IndexStrings_AsPossibleLogicItems().Count == setSrc.IndexStrings_AsPossibleLogicItems().Count)
            {
                result = setDst.IndexStrings_AsPossibleLogicItems()[setSrc.ValueByIndex[0]].Visible == setSrc.IndexStrings_AsPossibleLogicItems()[setSrc.ValueByIndex[0]].Visible;
            }
            else
            {
                result = false;
            }

            return result;
        }

        private bool CanCopyLogic(ISetting destination, ISetting source)
        {
            // Both sides must be Iec103DpLogicSetting; the visibility check then uses every index
            // in the source's ValueByIndex.
            Iec103DpLogicSetting setSrc = source as Iec103DpLogicSetting;
            Iec103DpLogicSetting setDst;
            if (setSrc != null)
            {
                setDst = destination as Iec103DpLogicSetting;
                if (setDst == null)
                {
                    return false;
                }
            }
            else
            {
                return false;
            }

            return CheckPossibleLogicItemsVisibility(setDst.IndexStrings_AsPossibleLogicItems(), setSrc.IndexStrings_AsPossibleLogicItems(), setSrc.ValueByIndex);
        }

        private bool CanCopyLogicOred(ISetting destination, ISetting source)
        {
            // Same check as for plain logic settings, restricted to Iec103DpLogicOredSetting on
            // both sides.
            Iec103DpLogicOredSetting setSrc = source as Iec103DpLogicOredSetting;
            Iec103DpLogicOredSetting setDst;
            if (setSrc != null)
            {
                setDst = destination as Iec103DpLogicOredSetting;
                if (setDst == null)
                {
                    return false;
                }
            }
            else
            {
                return false;
            }

            return CheckPossibleLogicItemsVisibility(setDst.IndexStrings_AsPossibleLogicItems(), setSrc.IndexStrings_AsPossibleLogicItems(), setSrc.ValueByIndex);
        }

        private bool CanCopyLogicDNP(ISetting destination, ISetting source)
        {
            // For DNP logic settings the indexes to check come from the Idx of each entry in
            // ValueByLogicItemList rather than from ValueByIndex.
            Iec103DpLogicDnpSetting setSrc = source as Iec103DpLogicDnpSetting;
            Iec103DpLogicDnpSetting setDst;
            if (setSrc != null)
            {
                setDst = destination as Iec103DpLogicDnpSetting;
                if (setDst == null)
                {
                    return false;
                }
            }
            else
            {
                return false;
            }

            return CheckPossibleLogicItemsVisibility(setDst.IndexStrings_AsPossibleLogicItems(), setSrc.IndexStrings_AsPossibleLogicItems(), setSrc.ValueByLogicItemList.Select((item) => item.Idx).ToList());
        }

        #endregion
        #region private

        private bool CheckPossibleLogicItemsVisibility(IEC103DotNetDriver.File.Iec103.LogicItemList destination, IEC103DotNetDriver.File.Iec103.LogicItemList source, List<int> sourceValue)
        {
            // Lists of different lengths fail at once. Otherwise each selected source index must
            // have the same Visible flag in both lists, and the loop stops at the first mismatch.
            // Example: both lists have 5 items and sourceValue is [1, 3]; if item 3 is visible in
            // the source but hidden in the destination, the result is false. An empty sourceValue
            // with equal lengths gives true.
            bool result = true;
            //si les listes ont la meme taille on compare les visibility d'eux 2
            if (source.Count == destination.Count)
            {
                for (int i = 0; i < sourceValue.Count; i++)
                {
                    if (destination[sourceValue[i]].Visible != source[sourceValue[i]].Visible)
                    {
                        result = false;
                        break;
                    }
                }
            }
            else
            {
                result = false;
            }
            return result;
        }
        #endregion

        #endregion
    }
}
