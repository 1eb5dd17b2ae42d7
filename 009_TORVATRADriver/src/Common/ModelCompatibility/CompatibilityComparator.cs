using System;
using System.Collections.Generic;
using System.Linq;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.ModelFile.Modbus;

namespace TORVATRA.Driver.Common.ModelCompatibility
{
    /// <summary>
    /// A Service class
    /// </summary>
    public abstract class CompatibilityComparator : ICompatibilityComparator
    {
        /// <summary>
        /// Gets the compatible model files.
        /// </summary>
        /// <param name="modelsList">the models list</param>
        /// <param name="modelNumber">the model number</param>
        /// <returns>Returns a list of IModelFile objects</returns>
        public abstract List<IModelFile> GetCompatibileModelFiles(
                List<IElement> modelsList, string modelNumber);

        /// <summary>
        /// Gets the list of supportec models.
        /// </summary>
        /// <param name="compatibileModels">The compatible models.</param>
        /// <param name="modelsList">The models list.</param>
        /// <returns>Returns a list of IModelFileObjects</returns>
        protected List<IModelFile> GetSupportedModels(
            ExtendedDictionaryWithList<string, string> compatibileModels, List<IElement> modelsList)
        {
            // Keys and versions in compatibileModels must already be upper case, because type
            // names and versions are upper-cased before lookup.
            List<IModelFile> supportedModels = new List<IModelFile>();

            foreach (IElement e in modelsList)
            {
                IType type = e as IType;
                if (type != null)
                {
                    if (compatibileModels.ContainsKey(type.Name.ToUpper()))
                    {
                        List<string> versionlist = compatibileModels[type.Name.ToUpper()];
                        foreach (string version in type.VersionList.Keys)
                        {
                            // A type version stored as "*" always matches, whatever versions were
                            // asked for.
                            if (versionlist.Contains(version.ToUpper()) ||
                                 version.Equals(Px30Service.OtherVersionId))
                            {
                                // A type whose version matches more than once would not add twice,
                                // since each version key is visited once; the same file can still
                                // appear under more than one type.
                                supportedModels.AddRange(type.VersionList[version]);
                            }
                        }
                    }
                }
            }

            return supportedModels;
        }

        /// <summary>
        /// Gets the models list.
        /// </summary>
        /// <param name="modelsList">The models list.</param>
        /// <param name="protocolName">The protocol EType.</param>
        /// <returns>Returns the models.</returns>
        protected List<IElement> GetModelsByProtocolName(string protocolName, List<IElement> modelsList)
        {
            // This list is never used; the result comes from FindAll.
            List<IElement> models = new List<IElement>();
            return modelsList.FindAll(Predicates.ElementProtocol(protocolName));
        }
    }
}
