/*
 * Represents one named string setting whose live value is read from and written to the registry on
 * every access, with DefaultValue passed along on each read. The public properties are thin
 * wrappers over the explicit ISettingValue members, which hold the actual behaviour. A second
 * value, ValueInFile, goes through the encryption and decryption file helpers in RegistryUtilities
 * instead of the registry.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using App.Resources;
using JaldeMex.SoftwareUpdate.ViewModels.Abstracts;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabSettings
{
    /// <summary>
    ///     The registry setting.
    /// </summary>
    public class RegistrySetting : SettingsBase, ISettingValue
    {
        private string _defaultValue;
        private string _settingsName;

        /// <summary>
        /// RegistrySetting constructor.
        /// </summary>
        /// <param name="registryName"></param>
        /// <param name="defaultValue"></param>
        public RegistrySetting(string registryName, string defaultValue)
        {
            // The name is set first because every registry read and write below is keyed on it.
            SettingsName = registryName;
            DefaultValue = defaultValue;
        }

        public string SettingsName
        {
            get => ((ISettingValue)this).SettingsName;
            set => ((ISettingValue)this).SettingsName = value;
        }

        public string SettingsValue
        {
            get => ((ISettingValue)this).Value;
            set => ((ISettingValue)this).Value = value;
        }
        public string SettingsValueInFile
        {
            get => ((ISettingValue)this).ValueInFile;
            set => ((ISettingValue)this).ValueInFile = value;
        }
        public string DefaultValue
        {
            get => ((ISettingValue)this).StoredDefault;
            set => ((ISettingValue)this).StoredDefault = value;
        }

        string ISettingValue.SettingsName
        {
            get => _settingsName;
            set => _settingsName = value;
        }
        object ISettingValue.Value
        {
            // Nothing is cached: each get goes back to the registry and passes DefaultValue as the
            // fallback.
            get
            {
                //read
                return RegistryUtilities.ReadSettingFromRegistry(SettingsName, DefaultValue);
            }
            set
            {
                // Null is stored as an empty string, so value.ToString() below cannot throw.
                if (value == null) { value = string.Empty; }

                 // A failed write is only logged as a warning. The change notification still
                 // fires, and the caller is not told about the failure.
                 if (!(RegistryUtilities.WriteSettingToRegistry(SettingsName, value.ToString())))
                 {
                     Global.Log.Warn(StringDecoder.GetEntry701() + value + StringDecoder.GetEntry702() + SettingsName);
                 }
                OnPropertyChanged(StringDecoder.GetEntry703());

            }
        }
        object ISettingValue.ValueInFile
        {
            get => RegistryUtilities.CreateDecryptionFile();
            set
            {
                if (value == null) { value = string.Empty; }

                // Writes the encryption file from the string value, then regenerates the
                // decryption file so the getter returns the new content. A value that is not a
                // string becomes null through the as cast.
                RegistryUtilities.CreateEncryptionFile(value as string);
                RegistryUtilities.CreateDecryptionFile();
                OnPropertyChanged(StringDecoder.GetEntry704());

            }
        }

        dynamic ISettingValue.StoredDefault
        {
            get => _defaultValue;
            set => _defaultValue = value;
        }

        /// <summary>
        /// Reset the settings back to their default value.
        /// </summary>
        public void ResetSetting()
        {
            // Goes through SettingsValue, so the default is actually written to the registry and
            // the change notification is raised.
            SettingsValue = DefaultValue;
        }

        public void DeleteSettingInRegistry()
        {
            //delete the setting in the registry
            try
            {
                // Exceptions are caught and logged here, so a failed delete does not reach the
                // caller.
                RegistryUtilities.DeleteSettingsValueInRegistry(SettingsName);
            }
            catch (Exception ex)
            {
                Global.Log.Error(StringDecoder.GetEntry705() + SettingsName + StringDecoder.GetEntry706() + ex);
            }
        }
    }
}
