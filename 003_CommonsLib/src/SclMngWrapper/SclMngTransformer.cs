using CommonsLib.Common;
using SclMng;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace CommonsLib.SclMngWrapper
{
    /// <summary>
    /// Converts an SCL file between its public form, as exchanged with the system tools, and the internal form the
    /// configurators work on, through the SclMng engine and the plug-ins in the "plugins" folder beside this library.
    /// Each conversion writes into its own new folder under <see cref="GetSclMngConverterTempPath"/>, which the
    /// programs delete when they close.
    /// </summary>
    public static class SclMngTransformer
    {
        /// <summary>
        /// The folder that holds the converted files.
        /// </summary>
        public static string GetSclMngConverterTempPath()
        {
            return Path.Combine(PathUtils.GetAppTempFolder(), "SclMngConverter");
        }

        /// <summary>
        /// Re-applies, in reverse, the transformations recorded in each IED of a public file. Returns true when a
        /// converted copy was written to outputFile, false when the file needed no change.
        /// </summary>
        public static bool ToInternal(string inputFile, ref string outputFile)
        {
            return Transform(inputFile, ref outputFile, null);
        }

        /// <summary>
        /// Applies a transformation chain ("ref|name[:ver][:params]" steps joined by ','), by default the configured
        /// one (<see cref="SclMngTransformationsConfig.GetTransformations"/>), and records it in each IED. Returns
        /// true when the public copy was written to outputFile. The plug-ins pick the IEDs they apply to by each
        /// IED's own type, so deviceType does not change the chain.
        /// </summary>
        public static bool ToPublic(string inputFile, ref string outputFile, string transformations = null, DeviceType deviceType = DeviceType.Other)
        {
            return Transform(inputFile, ref outputFile, transformations ?? SclMngTransformationsConfig.GetTransformations());
        }

        private static bool Transform(string inputFile, ref string outputFile, string transformations)
        {
            if (!File.Exists(inputFile))
            {
                throw new FileNotFoundException("SCL file not found", inputFile);
            }

            string pluginsPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "plugins");
            SclMng.SclMng sclMng = SclMng.SclMng.Instance(pluginsPath);
            SclTransformationEngine engine = SclTransformationEngine.Create(sclMng, inputFile);

            if (!string.IsNullOrEmpty(transformations))
            {
                List<SclTransformation> transformationList = sclMng.CreateTransformationList(transformations);
                if (transformationList == null || !engine.AddTransformationUpdate(transformationList))
                {
                    throw new SclMngTransfromerException("Invalid SCL transformations: " + transformations);
                }
            }

            string outputFolder = Path.Combine(GetSclMngConverterTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(outputFolder);
            outputFile = Path.Combine(outputFolder, Path.GetFileName(inputFile));

            SclMngOptions options = new SclMngOptions();
            options.WriteSclFileIfNoChange = false;
            options.SetNoSclGenerationPath(outputFolder);

            string writtenFile;
            if (!engine.Execute(outputFolder, out writtenFile, options))
            {
                throw new SclMngTransfromerException("SCL transformation failed: " + inputFile);
            }

            if (writtenFile == null)
            {
                return false;
            }
            outputFile = writtenFile;
            return true;
        }
    }
}
