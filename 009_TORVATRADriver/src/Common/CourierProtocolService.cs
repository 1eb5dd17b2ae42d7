/*
 * Decides whether a model file belongs to the Courier protocol by its runtime type. The
 * two-argument overload returns false for unselected files before checking the type.
 */
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ModelFile.Courier;

namespace TORVATRA.Driver.Common
{
    public static class CourierProtocolService
    {
        public static bool IsRelated(IModelFile modelFile)
        {
            return modelFile is AbstractCourierModelFile || modelFile is CourierHeader;
        }

        public static bool IsRelated(IModelFile modelFile, bool selected)
        {
            if (!selected)
                return false;

            return IsRelated(modelFile);
        }
    }
}
