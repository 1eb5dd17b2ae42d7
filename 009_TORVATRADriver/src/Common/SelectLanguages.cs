/*
 * Holds one process-wide list of selected language codes and decides whether a model file belongs
 * to that selection. The list defaults to just "lang_ind" until a caller assigns one, and
 * assigning null restores that default.
 */
namespace TORVATRA.Driver.Common
{
    using System.Collections.Generic;

    using TORVATRA.Driver.Interface;

    public static class SelectLanguages
    {
        private static List<string> mLanguages;

        public static List<string> Languages
        {
            get
            {
                if (mLanguages == null)
                {
                    mLanguages = new List<string>();
                    mLanguages.Add("lang_ind");
                }

                return mLanguages;
            }

            set
            {
                if (value == null)
                {
                    mLanguages = new List<string>();
                    mLanguages.Add("lang_ind");
                    return;
                }

                // Stores the caller's list itself, so later changes to that list change the
                // selection.
                mLanguages = value;
            }
        }

        public static bool IsRelated(IModelFile file, string forceLanguage)
        {
            if (file == null)
            {
                return false;
            }

            // An empty list selects every non-null file.
            if (Languages.Count <= 0)
            {
                return true;
            }

            // Matching is case-sensitive, and a forceLanguage that is in the list makes every
            // non-null file related, regardless of its own language.
            return Languages.Contains(file.Language) || (!string.IsNullOrEmpty(forceLanguage) && Languages.Contains(forceLanguage));
        }

        public static bool IsRelated(IModelFile file)
        {
            return SelectLanguages.IsRelated(file, string.Empty);
        }

        public static bool IsRelated(IModelFile file, bool isInstallAllLanguage)
        {
            // With all languages requested, any non-null file is related and the list is ignored.
            if (isInstallAllLanguage)
            {
                if (file == null)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
            else
            {
                return IsRelated(file);
            }
        }
    }
}
