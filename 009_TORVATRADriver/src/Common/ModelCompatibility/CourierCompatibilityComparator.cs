/*
 * Picks the Courier model files that suit one model number. It keeps the Courier-protocol
 * elements, cuts the number into a model code and a version code, and passes that single pair to
 * the base class's GetSupportedModels. With no Courier elements it returns an empty list at once.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Common.ModelCompatibility
{
    /// <summary>
    /// A Service class
    /// </summary>
    public class CourierCompatibilityComparator : CompatibilityComparator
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

            List<IElement> models = GetModelsByProtocolName(ProtocolName.COURIER, modelsList);
            if (models.Count == 0)
                return new List<IModelFile>();

            string model = string.Empty;
            string version = string.Empty;

            // A 15-character number whose characters at indexes 11 and 12 are letters or digits
            // splits into the first four characters and those two, e.g. "ABCD0000000E1ZZ" gives
            // model "ABCD" and version "E1". Numbers starting with an uppercase K or L keep at
            // most their first seven characters, e.g. "K12345678" gives "K123456".
            if (modelNumber.Length == 15 && char.IsLetterOrDigit(modelNumber, 11) && char.IsLetterOrDigit(modelNumber, 12))
            {
                model = modelNumber.Substring(0, 4);
                version = modelNumber.Substring(11, 2);
            }
            else if( modelNumber.StartsWith("K") || modelNumber.StartsWith("L"))
            {
                model = modelNumber.Substring(0, Math.Min(7, modelNumber.Length));
            }
            else
            {
                model = modelNumber;
            }

            // Without a version the wildcard "*" is stored, so GetSupportedModels returns only the
            // type's versions keyed "*".
            if (string.IsNullOrEmpty(version))
                version = Px10Px20Service.OtherVersionId;

            compatibileModels.Add(model.ToUpper(), version.ToUpper());

            return GetSupportedModels(compatibileModels, models);
        }
    }
}
