/*
 * Tells whether a model file belongs to the IEC103 family by testing it against five concrete
 * model-file types; the second overload also requires a selected flag.
 */
using System.Security.AccessControl;
using System.ServiceProcess;
using Melrovex.Common;
using Melrovex.DescriptionReader;
using Melrovex.Globalization;
using TORVATRA.Driver.ModelFile.IEC103;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Properties;
using TORVATRA.Driver.ServiceSharedClasses;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Common
{
    public static class IEC103ProtocolService
    {
        public static bool IsRelated(IModelFile modelFile)
        {
            if (modelFile is IEC103 || modelFile is IEC103BIN || modelFile is IEC103ICD || modelFile is IEC103FileHeader || modelFile is IEC103DeviceHeader)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns false for an unselected file without checking its type; otherwise gives the same
        /// result as the one-argument overload.
        /// </summary>
        public static bool IsRelated(IModelFile modelFile, bool selected)
        {
            if (!selected)
            {
                return false;
            }

            return IsRelated(modelFile);
        }

    }
}
