/*
 * Recognizes Px40 model names and extracts a two-character version code from model names and file
 * names. The result falls back to OtherVersionId "*" when a model name is too short or lacks '4'
 * as its third character, when a file name is too short, or when the extracted characters are not
 * all letters or digits. GetVersionFromModels applies GetVersionFromModel to every entry and
 * merges the distinct results.
 */
namespace TORVATRA.Driver.Common
{
    using System;
    using System.Collections.Generic;

    using TORVATRA.Driver.Interface;
    using TORVATRA.Logger;

    public static class Px40Service
    {
        /// <summary>
        /// The same "*" that Predicates uses to mark a version as not a real version file.
        /// </summary>
        public const string OtherVersionId = "*";
        
        /// <summary>
        /// Is Px40 model?
        /// </summary>
        /// <param name="type">Type instance.</param>
        /// <returns>Return true if Px40.</returns>
        public static bool IsPx40Model(IType type)
        {
            if (type == null)
            {
                throw new ArgumentNullException("type");
            }

            var cs = type.Name.ToCharArray();
            // Same first/third character rule as Predicates.IsPx40Element, but without the
            // protocol check: "P441" is Px40, while "P3" is not.
            return cs != null && cs.Length > 2 && (cs[0].Equals('P') && cs[2].Equals('4'));
        }

        /// <summary>
        /// Get version from model array.
        /// </summary>
        /// <param name="models">Models array.</param>
        /// <returns>Return models.</returns>
        public static string GetVersionFromModels(string[] models)
        {
            if (models == null || models.Length == 0)
            {
                return OtherVersionId;
            }

            // Only the first model is checked here; a later model that fails the same test adds
            // "*" to the result instead.
            if (models[0].Length < 14 || !models[0][2].Equals('4'))
            {
                return OtherVersionId;
            }

            var lsVersion = new List<string>();

            foreach (var model in models)
            {
                var version = Px40Service.GetVersionFromModel(model).ToUpper();
                if (!lsVersion.Contains(version))
                {
                    lsVersion.Add(version);
                }
            }

            if (lsVersion.Count > 0)
            {
                // Distinct uppercased versions are joined in first-seen order; for example, "ab",
                // "AB" and "c1" give "AB;C1".
                return string.Join(";", lsVersion.ToArray());
            }

            return OtherVersionId;
        }

        public static string GetVersionFromModel(string modelName)
        {
            if (string.IsNullOrEmpty(modelName) || modelName.Length < 14 || !modelName[2].Equals('4'))
            {
                return OtherVersionId;
            }

            var modelVersion = OtherVersionId;

            var tmpC = modelName.ToCharArray();

            // The version is the two characters at indexes 11 and 12, taken only when the name is
            // longer than 14. A name of exactly 14 keeps "*", which the check below returns
            // unchanged.
            if (tmpC != null && tmpC.Length > 14)
            {
                modelVersion = new string(tmpC, 11, 2);
            }

            foreach (var c in modelVersion)
            {
                if (!char.IsLetterOrDigit(c))
                {
                    return OtherVersionId;
                }
            }

            TORVATRALog.Debug(string.Format("Model(L:{0}):{1} Ver:{2}", tmpC.Length, modelName, modelVersion));

            return modelVersion;
        }

        public static string GetVersion(string fileName)
        {
            var fileVersion = OtherVersionId;
            var tmpC = fileName.ToCharArray();

            if (tmpC != null)
            {
                // Names over 16 characters use indexes 11 and 12 like model names. Names of 6 to
                // 16 use the two characters six from the end, so "abcdAB.zip" gives "AB". Shorter
                // names keep "*", and a null fileName throws.
                if (tmpC.Length > 16)
                {
                    fileVersion = new string(tmpC, 11, 2);
                }
                else if (tmpC.Length >= 6)
                {
                    fileVersion = new string(tmpC, tmpC.Length - 6, 2);
                }
            }

            foreach (char c in fileVersion)
            {
                if (!char.IsLetterOrDigit(c))
                {
                    return OtherVersionId;
                }
            }

            TORVATRALog.Debug(string.Format("File(L:{0}):{1} Ver:{2}", tmpC.Length, fileName, fileVersion));

            return fileVersion;
        }
    }
}
