/*
 * Picks the Modbus model files that suit one model number. It walks each DeviceType among the
 * Modbus-protocol elements and collects pairs of uppercased type name and uppercased version into
 * one dictionary. GetSupportedModels then turns those pairs back into files. Elements that are not
 * DeviceType add nothing, and an empty Modbus list returns an empty result at once.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.ModelFile.Modbus;

namespace TORVATRA.Driver.Common.ModelCompatibility
{
    /// <summary>
    /// A Service class
    /// </summary>
    public class ModbusCompatibilityComparator : CompatibilityComparator
    {
        /// <summary>
        /// Gets the list of compatibile ModelFile.
        /// </summary>
        /// <param name="modelsList">the models</param>
        /// <param name="modelNumber">the model number</param>
        /// <returns>Returns a list of IModelFile objects.</returns>
        public override List<IModelFile> GetCompatibileModelFiles(List<IElement> modelsList, string modelNumber)
        {
            ExtendedDictionaryWithList<string, string> compatibileModels =
                new ExtendedDictionaryWithList<string, string>();

            List<IElement> models = GetModelsByProtocolName(ProtocolName.MODBUS, modelsList);
            if (models.Count == 0)
                return new List<IModelFile>();

            // Each device type gives pairs from three sources: its matching ModbusFile entries,
            // then every ModbusASettingsFile, then every ModbusServiceFile.
            foreach (IElement element in models)
            {
                DeviceType deviceType = element as DeviceType;

                if (deviceType != null)
                {
                    // Only this first group is filtered by the model number; the predicate selects
                    // the files that carry it.
                    List<IModelFile> files = deviceType.ModelFiles.FindAll(Predicates.ElementHasModelNumeber(modelNumber));

                    if (files.Count > 0)
                    {
                        foreach (IModelFile iModelFile in files)
                        {
                            if (iModelFile is ModbusFile)
                            {
                                ModbusFile modbusFile = iModelFile as ModbusFile;
                                if (modbusFile != null)
                                {
                                    // The key is the file's parent type name; a file with no
                                    // parent falls back to the device type being walked.
                                    if (iModelFile.Parent != null)
                                    {
                                        compatibileModels.Add(modbusFile.Parent.Name.ToUpper(),
                                            modbusFile.Version.ToUpper());
                                    }
                                    else
                                    {
                                        compatibileModels.Add(deviceType.Name.ToUpper(),
                                            modbusFile.Version.ToUpper());
                                    }
                                }
                            }
                        }
                    }

                    // These settings files are added whatever the model number, so their versions
                    // count as supported for every number.
                    List<IModelFile> aSettings =
                        deviceType.ModelFiles.FindAll(Predicates.ModelFileIsType(
                        typeof(ModbusASettingsFile)));
                    if (aSettings.Count > 0)
                    {
                        foreach (IModelFile iModelFile in aSettings)
                        {
                            if (iModelFile is ModbusASettingsFile)
                            {
                                ModbusASettingsFile modbusASettings =
                                    iModelFile as ModbusASettingsFile;

                                if (modbusASettings != null)
                                {
                                    compatibileModels.Add(modbusASettings.Parent.Name.ToUpper(),
                                        modbusASettings.Version.ToUpper());
                                }
                            }
                        }
                    }

                    // Service files are likewise added without regard to the model number.
                    List<IModelFile> services =
                        deviceType.ModelFiles.FindAll(Predicates.ModelFileIsType(
                        typeof(ModbusServiceFile)));
                    if (services.Count > 0)
                    {
                        foreach (IModelFile iModelFile in services)
                        {
                            if (iModelFile is ModbusServiceFile)
                            {
                                ModbusServiceFile service = iModelFile as ModbusServiceFile;
                                if (service != null)
                                {
                                    compatibileModels.Add(service.Parent.Name.ToUpper(),
                                        service.Version.ToUpper());
                                }
                            }
                        }
                    }
                }
            }
            // The base method matches the pairs against every Modbus element's version list, not
            // only the device types that produced them.
            return GetSupportedModels(compatibileModels, models);
        }
    }
}
