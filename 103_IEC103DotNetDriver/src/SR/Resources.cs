/*
 * Maps numeric resource ids to display strings through one static dictionary shared by the whole
 * process. A caller installs a table with SetTranslationTable, using RequriedTranslationsIds to
 * learn which ids it should fill. After that, LoadString and Format look strings up by id. An
 * unknown id or a null table yields an empty string instead of an exception.
 */
namespace IEC103DotNetDriver.SR
{
    using System.Collections.Generic;
    internal class Resources
    {

        public static uint P6OBJ_PROTFILE = 1026;
        public static uint P6TEXT_ADRESSE = 2026;
        public static uint P6TEXT_KOMMENTAR = 2095;
        public static uint P6TEXT_DEVICE = 2217;
        public static uint P6TEXT_KOMMDATUM = 2218;
        public static uint P6TEXT_KOMMUHRZEIT = 2219;
        public static uint P6TEXT_LANGUAGE_OFFSET = 2900;
        public static uint P6TEXT_LANGUAGE_ENGLISH = 2901;
        public static uint P6TEXT_LANGUAGE_POLISH = 2904;
        public static uint P6TEXT_CHANGEMANUAL = 2941;
        public static uint P6TEXT_MCLKOMMENTAR = 2942;
        public static uint P6MSG_M_SETTINGDATA = 3099;
        public static uint P6MSG_E_MEMORY = 4001;
        public static uint P6MSG_E_CHECKSUM = 4002;
        public static uint P6MSG_E_INFO = 4003;
        public static uint P6MSG_E_OPENFILE = 4007;
        public static uint P6MSG_E_READDMOD = 4016;
        public static uint P6MSG_E_DMODFILENAME = 4017;
        public static uint P6MSG_E_PARAM = 4018;
        public static uint P6MSG_E_PARAMDMOD = 4019;
        public static uint P6MSG_E_FILEFORMAT = 4020;
        public static uint P6MSG_E_REVNR = 4021;
        public static uint P6MSG_E_NODMODLOAD = 4022;
        public static uint P6MSG_E_DMODINHALT = 4023;
        public static uint P6MSG_E_VALUE = 4034;
        public static uint P6MSG_E_MPA = 4035;
        public static uint P6MSG_E_DONTKNOW = 4504;
        public static uint P6MSG_E_STOPKOMM = 4623;
        public static uint P6MSG_E_INVALBOOLOPERAND = 4633;
        public static uint P6MSG_E_OPCHANGEDTONOT = 4634;
        public static uint P6MSG_E_OPCHANGED = 4635;
        public static uint P6MSG_E_CHECKCORRECTLOGICEQN = 4636;
        public static uint P6MSG_Q_PARAMDATLESEN = 5010;
        /// <summary>
        /// Starts as an empty dictionary, so before SetTranslationTable runs every lookup returns
        /// an empty string.
        /// </summary>
        private static Dictionary<uint, string> translationTable = new Dictionary<uint, string>();

        /// <summary>
        /// Load appropriate string for the provided resource id
        /// </summary>
        /// <param name="resourceId">Value of resource id to look for.</param>
        internal static string LoadString(uint resourceId)
        {
            string result = string.Empty;

            // SetTranslationTable can store null, and this guard turns that into an empty result
            // instead of a NullReferenceException.
            if (translationTable == null)
                return result;

            // On a miss TryGetValue sets result to null, so it is reset to keep the rule that this
            // method never returns null.
            if (!translationTable.TryGetValue(resourceId, out result))
                result = string.Empty;
            return result;
        }

        internal static bool LoadString(out string resource, uint resourceId)
        {
            // Always reports success, so a missing id shows only as an empty resource string.
            resource = LoadString(resourceId);
            return true;
        }

        internal static string Format(uint formatId, string szName)
        {
            // The loaded string is the format pattern and szName fills {0}. A missing id gives an
            // empty pattern and so an empty result. A pattern with malformed braces or an index
            // above 0 makes string.Format throw FormatException.
            return string.Format(LoadString(formatId), szName);
        }

        internal static uint[] RequriedTranslationsIds()
        {
            // Builds a new array on each call listing all 33 id fields, in a different order from
            // their declarations, and reads their current values since they are not constants.
            return new uint[] {
                                  P6MSG_E_STOPKOMM, P6OBJ_PROTFILE, P6TEXT_DEVICE, P6TEXT_KOMMENTAR, P6TEXT_MCLKOMMENTAR, P6TEXT_KOMMDATUM, P6TEXT_KOMMUHRZEIT,
                                  P6MSG_E_FILEFORMAT, P6MSG_E_INFO, P6MSG_M_SETTINGDATA, P6MSG_E_MPA, P6MSG_E_VALUE, P6TEXT_ADRESSE, P6TEXT_CHANGEMANUAL,
                                  P6TEXT_LANGUAGE_OFFSET, P6TEXT_LANGUAGE_ENGLISH, P6TEXT_LANGUAGE_POLISH, P6MSG_E_PARAM, P6MSG_E_OPENFILE, P6MSG_E_CHECKSUM,
                                  P6MSG_E_MEMORY, P6MSG_Q_PARAMDATLESEN, P6MSG_E_INVALBOOLOPERAND, P6MSG_E_OPCHANGEDTONOT, P6MSG_E_OPCHANGED,
                                  P6MSG_E_CHECKCORRECTLOGICEQN, P6MSG_E_DMODFILENAME, P6MSG_E_REVNR, P6MSG_E_PARAMDMOD, P6MSG_E_NODMODLOAD, P6MSG_E_DONTKNOW,
                                  P6MSG_E_READDMOD, P6MSG_E_DMODINHALT
                              };
        }

        internal static void SetTranslationTable(Dictionary<uint, string> tTable)
        {
            // Keeps the caller's dictionary by reference for all later lookups, so changes made to
            // it afterwards are seen. Passing null makes every lookup return empty.
            translationTable = tTable;
        }
    }
}
