using System.Collections.Generic;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Common.ModelCompatibility
{
    /// <summary>
    /// Compatibility comparator interface
    /// </summary>
    public interface ICompatibilityComparator
    {
        /// <summary>
        /// Gets the model files which are compatibile with the specified modelNumber.
        /// </summary>
        /// <param name="modelsList">the model file list</param>
        /// <param name="modelNumber">the model number</param>
        /// <returns>Returns the list of IModelFiles which are compatible with the specified modelnumber.</returns>
        List<IModelFile> GetCompatibileModelFiles(List<IElement> modelsList, string modelNumber);
    }
}
