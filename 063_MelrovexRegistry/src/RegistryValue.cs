using Microsoft.Win32;
using System;
using System.Globalization;

namespace Melrovex.Registry
{
    /// <summary>
    /// Represents the combination of a key name and a value name.
    /// </summary>
    public class RegistryValue
    {
        private string mKeyName;
        private string mValueName;
        private object mDefaultValue;

        /// <summary>
        /// Creates a new instance of the RegistryValue class.
        /// </summary>
        /// <param name="keyName"></param>
        /// <param name="valueName"></param>
        public RegistryValue(string keyName, string valueName)
            : this(keyName, valueName, null)
        {

        }
        /// <summary>
        /// Creates a new instance of the RegistryValue class.
        /// </summary>
        /// <param name="keyName"></param>
        /// <param name="valueName"></param>
        /// <param name="defaultValue"></param>
        public RegistryValue(string keyName, string valueName, object defaultValue)
        {
            this.mKeyName = keyName;
            this.mValueName = valueName;
            this.mDefaultValue = defaultValue;
        }

        /// <summary>
        /// Gets the key name for this registry value.
        /// </summary>
        public string KeyName
        {
            get
            {
                return this.mKeyName;
            }
        }
        /// <summary>
        /// Gets the value name for this regstiry value.
        /// </summary>
        public string ValueName
        {
            get
            {
                return this.mValueName;
            }
        }
        /// <summary>
        /// Gets the default value for this registry value.
        /// </summary>
        public object DefaultValue
        {
            get
            {
                return this.mDefaultValue;
            }
        }

        /// <summary>
        /// Gets the value as a string instead of an object.
        /// </summary>
        public string ValueAsString
        {
            get
            {
                string returnValue = string.Empty;
                // KeyName must be a full path that starts with a root such as HKEY_CURRENT_USER,
                // as the static Registry.GetValue requires; a missing key yields null and so an
                // empty string.
                object value = RegistryValue.GetValue(this.KeyName, this.ValueName, this.DefaultValue);
                if (value != null)
                {
                    returnValue = value.ToString();
                }
                return returnValue;
            }
            set
            {
                // Writes through the static Registry.SetValue, which creates the key if it is
                // missing and always stores the value as REG_SZ.
                RegistryValue.SetValue(this.KeyName, this.ValueName, value);
            }
        }


        /// <summary>
        /// Gets the Registry value named valueName of the key keyName.
        /// </summary>
        /// <param name="keyName"></param>
        /// <param name="valueName"></param>
        /// <returns></returns>
        public static object GetValue(string keyName, string valueName, object defaultValue)
        {
            object returnValue = null;

            try
            {
                // Returns null when the key does not exist, and the default when the key exists
                // but the value name does not.
                returnValue = Microsoft.Win32.Registry.GetValue(keyName, valueName, defaultValue);
            }
            catch (System.Security.SecurityException ex)
            {
                ReportException(keyName, valueName, defaultValue, ex);
            }
            catch (System.IO.IOException ex)
            {
                ReportException(keyName, valueName, defaultValue, ex);
            }
            catch (System.ArgumentException ex)
            {
                ReportException(keyName, valueName, defaultValue, ex);
            }
            finally
            {
                if (returnValue == null)
                {
                    // The formatted message is built and then discarded, so nothing is recorded
                    // when the value is missing.
                    string.Format(CultureInfo.InvariantCulture, "RegistryValue.GetValue() key name: '{0}' or value name: '{1}' does not exist.", keyName, valueName);
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Sets the value in the registry.
        /// </summary>
        /// <param name="keyName"></param>
        /// <param name="valueName"></param>
        /// <param name="value"></param>
        public static void SetValue(string keyName, string valueName, string value)
        {
            bool success = false;

            try
            {
                // success is set only after the write returns, so the finally block sees false for
                // every caught exception.
                Microsoft.Win32.Registry.SetValue(keyName, valueName, value, RegistryValueKind.String);
                success = true;
                return;
            }
            catch (System.Security.SecurityException ex)
            {
                ReportException(keyName, valueName, value, ex);
                throw;
            }
            catch (UnauthorizedAccessException ex)
            {
                ReportException(keyName, valueName, value, ex);
                throw;
            }
            catch (System.ArgumentException ex)
            {
                ReportException(keyName, valueName, value, ex);
                throw;
            }
            finally
            {

                if (!success)
                {
                    string.Format(CultureInfo.InvariantCulture, "RegistryValue.GetValue() key name: '{0}' or value name: '{1}' does not exist.", keyName, valueName);
                }
            }
        }

        /// <summary>
        /// Utility method for reporting an exception.
        /// </summary>
        /// <param name="keyName"></param>
        /// <param name="valueName"></param>
        /// <param name="defaultValue"></param>
        /// <param name="e"></param>
        private static void ReportException(string keyName, string valueName, object defaultValue, Exception e)
        {
            // The message is built and then discarded; GetValue swallows these exceptions while
            // SetValue rethrows them, and any other exception type still reaches the caller.
            string.Format(CultureInfo.InvariantCulture, "RegistryValue.GetValue({0}, {1}, {2}) - {3}: {4}", keyName, valueName, defaultValue, e.GetType().Name, e.Message);
        }

        /// <summary>
        /// Gets the Registry value named valueName subkey.
        /// </summary>
        /// <param name="keyName"></param>
        /// <param name="valueName"></param>
        /// <returns></returns>
        public static string GetValueAsString(string keyName, string valueName, object defaultValue)
        {
            object value = RegistryValue.GetValue(keyName, valueName, defaultValue);
            if (value != null)
            {
                return value.ToString();
            }
            return string.Empty;
        }

        /// <summary>
        /// Gets the Registry value named valueName subkey.
        /// </summary>
        /// <param name="keyName"></param>
        /// <param name="valueName"></param>
        /// <returns></returns>
        public static string GetValueAsString(string keyName, string valueName)
        {
            return RegistryValue.GetValueAsString(keyName, valueName, null);
        }
    }
}
