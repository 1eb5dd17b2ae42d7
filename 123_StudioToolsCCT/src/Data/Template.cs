/*
 * Holds one curve template: its id, its names and help texts keyed by language code, and the curve
 * definition read from XML. Name and HelpBox look up LanguageResources.Language on every read. If
 * that entry is missing they fall back to the en-GB entry, then to an empty string, so the text
 * follows the active language without reloading.
 */
#region NameSpaces
using System;
using System.Collections.Generic;
using UserCurveTool.Languages;
using Studio.Tools.CCT.Data.Templates;
#endregion

namespace Studio.Tools.CCT.Data
{
    public class Template
    {

        /// <summary>
        /// Fallback key for lookups. If a template has neither the active language nor en-GB, its
        /// name and help text read as empty.
        /// </summary>
        public const string DefaultLanguage = "en-GB";


        //property member
        private Dictionary<string, string> mNames;
        public Dictionary<string, string> Names
        {
            get
            {
               return this.mNames;
            }
            set
            {
                this.mNames = value;
            }
        }

        private XML_CurveDefinitionItem mCurveDefinition;
        public XML_CurveDefinitionItem CurveDefinition
        {
            get
            {
                return this.mCurveDefinition;
            }
            set
            {
                this.mCurveDefinition = value;
            }
        }

        private Dictionary<string, string> mHelpBoxes;
        public Dictionary<string, string> HelpBoxes
        {
            get
            {
                return this.mHelpBoxes;
            }
            set
            {
                this.mHelpBoxes = value;
            }
        }

        /// <summary>
        /// Derived from the current range. A start above the end, such as start 10 and end 2, gives
        /// eReset. Equal or rising bounds give eOperate, and no definition gives eUnknown.
        /// </summary>
        public eCurveCharacteristicType CurveCharacteristicType
        {
            get
            {
                if (mCurveDefinition == null)
                    return eCurveCharacteristicType.eUnknown;
                
                double start = this.mCurveDefinition.CurrentRange.Start;
                double end = this.mCurveDefinition.CurrentRange.End;
                
                if (start > end)
                    return eCurveCharacteristicType.eReset;

                return eCurveCharacteristicType.eOperate;
            }        
        }

        public Template() 
        {            
            mNames = new Dictionary<string, string>();
            mHelpBoxes = new Dictionary<string, string>();
        }

        public string Name
        {
            get
            {
                return GetTemplateName(LanguageResources.Language);
            }
        }

        public string HelpBox
        {
            get
            {
                return GetHelpBox(LanguageResources.Language);
            }
        }

        private string GetTemplateName(string lang)
        {          
            return GetValueFromDictionary(this.Names, lang);
        }

        private string GetHelpBox(string lang)
        {
            return GetValueFromDictionary(this.mHelpBoxes, lang);
        }

        /// <summary>
        /// Tries the given language first, then DefaultLanguage. A null dictionary, or a miss on
        /// both keys, returns String.Empty.
        /// </summary>
        private string GetValueFromDictionary(Dictionary<string, string> dict, string lang)
        {
            if (dict == null)
                return String.Empty;

            string value = string.Empty;
            if (dict.TryGetValue(lang, out value))
            {
                return value;
            }
            else if (dict.TryGetValue(DefaultLanguage, out value))
            {
                return value;
            }
            return String.Empty;
        }

        private string mId;
        public string Id
        {
            get
            {
                return this.mId;
            }
            set
            {
                this.mId = value;
            }
        }
      
    }
}
