/*
 * Picks the IEC 103 model files that suit one model number. It keeps the IEC103-protocol elements,
 * splits the number at its first hyphen into a model and a version, and passes that pair to
 * GetSupportedModels. With no such elements it returns an empty list at once.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Common.ModelCompatibility
{
    /// <summary>
    /// A Service class
    /// </summary>
    public class IEC103CompatibilityComparator : CompatibilityComparator
    {
        /// <summary>
        ///  Gets the compatibile ModelFile list.
        /// </summary>
        /// <param name="modelsList">the models list</param>
        /// <param name="modelNumber">the model number</param>
        /// <returns>Returns the list of compatibile ModelFile objects.</returns>
        public override List<IModelFile> GetCompatibileModelFiles(List<IElement> modelsList, string modelNumber)
        {
            ExtendedDictionaryWithList<string, string> compatibileModels =
                new ExtendedDictionaryWithList<string, string>();

            List<IElement> models = GetModelsByProtocolName(ProtocolName.IEC103, modelsList);
            if (models.Count == 0)
                return new List<IModelFile>();

            string model = string.Empty;
            string version = string.Empty;

            // A split happens only when there is a hyphen and the first space is absent or at
            // index 2. For example, "AB 12-C3" gives model "AB12" and version "C3", while "A
            // 12-C3" stays whole as the model. Text after the hyphen, further hyphens included,
            // becomes the version, and "AB12-" gives the wildcard.
            if (modelNumber.IndexOf("-") != -1 && (modelNumber.IndexOf(" ") == -1 || modelNumber.IndexOf(" ") == 2))
            {
                int index = modelNumber.IndexOf("-");
                model = modelNumber.Substring(0, index).Replace(" ", string.Empty);
                version = modelNumber.Substring(index + 1, modelNumber.Length - index - 1);
            }
            else
            {
                model = modelNumber;
            }

            if (string.IsNullOrEmpty(version))
                version = Px30Service.OtherVersionId;

            compatibileModels.Add(model.ToUpper(), version.ToUpper());

            return GetSupportedModels(compatibileModels, models);
        }
    }
}
