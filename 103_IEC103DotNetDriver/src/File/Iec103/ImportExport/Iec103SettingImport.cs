/*
 * Writes one imported value onto a wrapped AIec103Setting and reports whether the setting now
 * holds it. The constructor fixes the target setting. Make then branches on the import's
 * SettingType, stores the value through Value, ValueByIndex, ValueByLogicItemList or ValueBlocked,
 * and reads the setting back to decide the result. Index-based types match text or index lists
 * against IndexStrings or the possible logic items. Logic-list text goes through ParseLogicString,
 * which uses ConvertStringToOperator for operator words, and types without a case are left
 * unchanged and report true.
 */
using Studio.Data.Model.Settings;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Text.RegularExpressions;

namespace IEC103DotNetDriver.File.Iec103.ImportExport
{
    internal class Iec103SettingImport
    {
        /// <summary>
        /// Target setting that every Make call writes into; it is fixed at construction.
        /// </summary>
        AIec103Setting mIec103Setting;

        public Iec103SettingImport(AIec103Setting iec103Setting)
        {
            mIec103Setting = iec103Setting;
        }

        #region Make

        /// <summary>
        /// Returns true when the value read back from the setting matches the import and false when
        /// it does not; the List case can also throw.
        /// </summary>
        public bool Make(ImportableParameters importableParameters)
        {
            switch (importableParameters.Type)
            {

                case SettingType.Text:
                    int iMaxLengthOfString;
                    // For Text, MaxValue is read as the maximum string length; when it is not an
                    // integer, the value is stored unpadded.
                    if (Int32.TryParse(mIec103Setting.MaxValue, out iMaxLengthOfString))
                    {
                        
                        int iDelta = iMaxLengthOfString - importableParameters.Value.Length;
                        // Shorter input is padded with spaces to the full length: MaxValue "8" and
                        // input "abc" store "abc" plus five spaces, and the trimmed comparison
                        // still reports a match.
                        if (iDelta > 0)
                        {
                            mIec103Setting.Value = importableParameters.Value.PadRight(iMaxLengthOfString, ' ');
                            return mIec103Setting.Value.Trim().Equals(importableParameters.Value.Trim());
                        }
                    }

                    // Input at or over the maximum length is stored as given, not truncated.
                    mIec103Setting.Value = importableParameters.Value;
                    return mIec103Setting.Value.Trim().Equals(importableParameters.Value.Trim());

                case SettingType.Numeric:

                    mIec103Setting.Value = importableParameters.Value;

                    // Takes the text before the first space of the stored value, e.g. "42 ms"
                    // gives "42".
                    string sValueWithoutSpecialChars = mIec103Setting.Value.Split(' ')[0];

                    // When that leading token is an integer, it is compared with the whole trimmed
                    // input; otherwise the full stored value is compared.
                    if (Int32.TryParse(sValueWithoutSpecialChars, out _))
                    {
                        return sValueWithoutSpecialChars.Trim().Equals(importableParameters.Value.Trim());
                    }
                    
                    return mIec103Setting.Value.Trim().Equals(importableParameters.Value.Trim());
                    
                case SettingType.Logical:
                    
                    // Whitespace runs collapse to one space on both sides, so spacing differences
                    // do not block a match.
                    string sInput = Regex.Replace(importableParameters.Value, @"\s+", " ").Trim();
                    LogicItemList possibleLogicItemDescriptions = mIec103Setting.IndexStrings_AsPossibleLogicItems();
                    List<int> indexes = new List<int>();
                    for(int i = 0; i < possibleLogicItemDescriptions.Count; i++)
                    {
                        string sTest = Regex.Replace(possibleLogicItemDescriptions[i].ToStringWithOperatorTekst, @"\s+", " ").Trim();
                        if (sTest.Equals(sInput))
                        {
                            indexes.Add(i);
                            // Only the first matching item is kept, so indexes holds zero or one
                            // entry.
                            break;
                        }
                    }

                    mIec103Setting.ValueByIndex = indexes;

                    // Success means either the same first index is read back, or there was no
                    // match and the setting is empty.
                    if (mIec103Setting.ValueByIndex.Count > 0 && indexes.Count > 0)
                    {
                        return mIec103Setting.ValueByIndex[0] == indexes[0];
                    }
                    
                    return mIec103Setting.ValueByIndex.Count == 0 && indexes.Count == 0;
                    
                case SettingType.ChoiceList:
                case SettingType.Boolean:

                    // For ChoiceList and Boolean, the input must equal a description exactly, case
                    // included, and the position is stored as a string: the third entry stores
                    // "2".
                    IList<string> possibleDescriptions = new ReadOnlyCollection<string>(mIec103Setting.IndexStrings);
                    int indexInList = -1;
                    for (int i = 0; i < possibleDescriptions.Count; i++)
                    {
                        if (possibleDescriptions[i].Equals(importableParameters.Value))
                        {
                            indexInList = i;
                            mIec103Setting.Value = Convert.ToString(i);
                            break;
                        }
                    }
                    // With no match, Value keeps its old content and is compared with "-1".
                    return mIec103Setting.Value.Equals(indexInList.ToString());
                
                case SettingType.Decimal:
                case SettingType.Date:
                
                    // ValueBlocked is raised when the input is not an invariant-culture number;
                    // the value is stored either way.
                    mIec103Setting.ValueBlocked = !Double.TryParse(importableParameters.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out _);
                    mIec103Setting.Value = importableParameters.Value;
                    try
                    {
                        // Compares the stored value's leading token with the input as floats, so
                        // formatting differences such as "1.50" against "1.5" still match.
                        float difference = Convert.ToSingle(mIec103Setting.Value.Split(' ')[0], CultureInfo.InvariantCulture);
                        return Convert.ToSingle(importableParameters.Value, CultureInfo.InvariantCulture) == difference;
                    }
                    catch (Exception)
                    {
                        // Convert throws on text that is not a number, and this fallback compares
                        // the trimmed strings instead.
                        return mIec103Setting.Value.Trim().Equals(importableParameters.Value.Trim());
                    }

                case SettingType.List:
                    
                    if (!string.IsNullOrEmpty(importableParameters.ValueItems))
                    {
                        List<int> validIndexes = new List<int>();
                        // ValueItems holds indexes joined by "or" in any case: "1 OR 3" splits to
                        // "1 " and " 3" and parses to [1, 3]. An entry that is not an integer
                        // makes int.Parse throw out of Make.
                        List<int> indexesToUpdate = new List<int>(Array.ConvertAll(importableParameters.ValueItems.Trim().ToLower().Split(new [] { "or" }, StringSplitOptions.RemoveEmptyEntries), int.Parse));
                        LogicItemList possibleLogicItems = mIec103Setting.IndexStrings_AsPossibleLogicItems();

                        foreach (int iIndexToUpdate in indexesToUpdate) 
                        {
                            // An index counts only when it is below the item count and that item
                            // is Visible.
                            if (possibleLogicItems.Count > iIndexToUpdate && possibleLogicItems[iIndexToUpdate].Visible) 
                            {
                                validIndexes.Add(iIndexToUpdate);
                            }
                        }
                        
                        // The list is applied all or nothing: one rejected index leaves
                        // ValueByIndex unchanged, and the result then depends on its old first
                        // entry.
                        if (validIndexes.Count == indexesToUpdate.Count) 
                        {
                            mIec103Setting.ValueByIndex = indexesToUpdate;
                        }

                        return mIec103Setting.ValueByIndex.Count > 0 && indexesToUpdate.Count > 0 && mIec103Setting.ValueByIndex[0] == indexesToUpdate[0];
                    }

                    // Empty or null ValueItems clears the selection; success also needs the
                    // trimmed Value text to appear in ValuePresentation.
                    mIec103Setting.ValueByIndex = new List<int>();
                    return mIec103Setting.ValueByIndex.Count == 0 && mIec103Setting.ValuePresentation.Contains(importableParameters.Value.Trim());
                
                case SettingType.LogicList:
                    
                    // A null result means unreadable input, while an empty list means an explicit
                    // empty selection.
                    LogicItemList logicItemList = ParseLogicString(importableParameters.ValueItems);
                    
                    if (logicItemList != null && logicItemList.Count != 0) 
                    {
                        mIec103Setting.ValueByLogicItemList = logicItemList;
                        // Only the first index read back is checked against the first parsed item.
                        return mIec103Setting.ValueByIndex.Count > 0 && mIec103Setting.ValueByIndex[0] == logicItemList[0].Idx;
                    }
                    
                    mIec103Setting.ValueByLogicItemList = new LogicItemList();
                    // After clearing, this returns false for unreadable input and true for an
                    // empty one.
                    return logicItemList != null && logicItemList.Count == 0;
                
                default:
                    return true;
            }
        }

        /// <summary>
        /// Integer tokens select possible logic items, and other tokens build the operator applied
        /// to the next selected item: "1 or 3" gives item 1 with None and item 3 with OR. Returns
        /// null for null input or any bad token, and an empty list for "" or spaces only.
        /// </summary>
        private LogicItemList ParseLogicString(string valueItems)
        {
            if (valueItems == null) 
            {
                return null;
            }
            
            LogicItemList result = new LogicItemList();
            
            if(valueItems == string.Empty)
            {
                return result;
            }

            LogicItemList possibleLogicItems = mIec103Setting.IndexStrings_AsPossibleLogicItems();
            string[] input = valueItems.Split(new []{' '}, StringSplitOptions.RemoveEmptyEntries);

            // The operator and its text carry over between tokens until a number consumes them; a
            // trailing operator with no number after it is dropped.
            LogicOperators lastOperator = LogicOperators.None;
            string operatorAsString = string.Empty;

            foreach (var s in input)
            {
                int inputAsInt = 0;
                bool parseFailed = false;
                if (int.TryParse(s, out inputAsInt))
                {
                    if (possibleLogicItems.Count > inputAsInt && possibleLogicItems[inputAsInt].Visible)
                    {
                        LogicItem theItemToAdd = possibleLogicItems[inputAsInt];
                        // Each added item takes the pending operator, so the first item gets None
                        // unless an operator precedes it.
                        theItemToAdd.Operator = lastOperator;
                        result.Add(theItemToAdd);
                        parseFailed = false;
                        lastOperator = LogicOperators.None;
                        operatorAsString = string.Empty;
                    }
                    else
                    {
                        parseFailed = true;
                    }
                }
                else
                {
                    // Operator words are concatenated: "and" then "not" first sets AND and then
                    // becomes "andnot", giving AND_NOT.
                    operatorAsString += s;
                    if(ConvertStringToOperator(operatorAsString, out LogicOperators op))
                    {
                        lastOperator = op;
                    }
                    else
                    {
                        // Once the concatenation is no known operator, the whole parse fails, e.g.
                        // "or and" becomes "orand".
                        parseFailed = true;
                    }
                }

                if (parseFailed)
                {
                    return null;
                }
            }

            return result;
        }

        /// <summary>
        /// Matching ignores case and surrounding spaces; output is None whenever this returns
        /// false.
        /// </summary>
        private bool ConvertStringToOperator(string input, out LogicOperators output)
        {
            output = LogicOperators.None;

            switch (input.Trim().ToLower())
            {
                case "or":
                    output = LogicOperators.OR;
                    return true;
                case "and":
                    output = LogicOperators.AND;
                    return true;
                case "not":
                    output = LogicOperators.NOT;
                    return true;
                case "andnot":
                    output = LogicOperators.AND_NOT;
                    return true;
                case "ornot":
                    output = LogicOperators.OR_NOT;
                    return true;
                default:
                    return false;
            }
        }
        
        #endregion
    }
}
