using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.Data.Facade
{
    /// <summary>
    /// Driver collection providing read-only access for users.
    /// </summary>
    public sealed class DriverCollection
    {
        /// <summary>
        /// Manager collection in the form of key-value pair where key is driver identity.
        /// </summary>
        private readonly Dictionary<DriverId, IDriverManager> mDrivers = new Dictionary<DriverId, IDriverManager>();

        /// <summary>
        /// Manager collection in the form of key-value pair where key1 is protocol type, key2 is feature.
        /// </summary>
        private readonly Dictionary<int, Dictionary<int, IDriverManager>> mFeatureDrivers
            = new Dictionary<int, Dictionary<int, IDriverManager>>();

        /// <summary>
        /// Initializes the driver manager.
        /// </summary>
        /// <param name="manager">Driver manager to be initialized.</param>
        /// <param name="mainWindowHandle">Handle of main window.</param>
        /// <param name="dataFacade">Data facade containing the proxy factory set.</param>
        private void InitializeDriverManager(IDriverManager manager, IntPtr mainWindowHandle, IDataFacade dataFacade)
        {
            // Registers the factories, initializes the manager, then indexes it by protocol and
            // feature. Each failed registration is logged and skipped so that one bad entry does
            // not stop the rest.
            if (manager == null || dataFacade == null)
                return;

            foreach (IElementProxyFactory factory in manager.ProxyFactories)
            {
                try
                {
                    // Adding a second factory with the same SupportedType key throws; the
                    // exception is logged and the first factory registered stays in use.
                    dataFacade.ProxyFactories.Add(factory);
                }
                catch (Exception exception)
                {
                    EventLogger.Instance.WriteException(exception);
                }
            }

            // Not wrapped in try, so an exception here propagates out of Initialize and the
            // remaining managers are not initialized.
            manager.Initialize(mainWindowHandle);

            int[] types = manager.ProtocolTypes;
            if (types == null)
                return;

            foreach (int type in types)
            {
                int[] features = manager.GetSupportedFeatures(type);
                if (features == null) continue;

                foreach (int feature in features)
                {
                    try
                    {
                        if (!mFeatureDrivers.ContainsKey(type))
                        {
                            mFeatureDrivers.Add(type, new Dictionary<int, IDriverManager>());
                        }

                        // Add throws on a duplicate protocol and feature pair, so the manager
                        // loaded first keeps the slot and the later one is only logged.
                        mFeatureDrivers[type].Add(feature, manager);
                    }
                    catch (Exception exception)
                    {
                        EventLogger.Instance.WriteException(exception);
                    }
                }
            }
        }

        /// <summary>
        /// Initialises the driver collection.
        /// </summary>
        /// <param name="mainWindowHandle">Handle of main window.</param>
        /// <param name="dataFacade">Data facade containing the proxy factory set.</param>
        public void Initialize(IntPtr mainWindowHandle, IDataFacade dataFacade)
        {
            // Drivers have to be discovered before initialization, because InitializeDriverManager
            // iterates what LoadDrivers filled.
            LoadDrivers();

            foreach (IDriverManager driver in mDrivers.Values)
            {
                InitializeDriverManager(driver, mainWindowHandle, dataFacade);
            }
        }

        /// <summary>
        /// Releases the driver collection.
        /// </summary>
        public void Release(IDataFacade dataFacade)
        {
            // The feature maps are cleared before managers shut down, so lookups return null
            // rather than reaching a manager being shut down.
            foreach (Dictionary<int, IDriverManager> features in mFeatureDrivers.Values)
            {
                features.Clear();
            }
            mFeatureDrivers.Clear();

            foreach (IDriverManager manager in mDrivers.Values)
            {
                try
                {
                    foreach (IElementProxyFactory factory in manager.ProxyFactories)
                    {
                        // If removing a factory or shutting down throws, the rest of that
                        // manager's factories stay registered, and Shutdown may be skipped.
                        dataFacade.ProxyFactories.Remove(factory);
                    }
                    manager.Shutdown();
                }
                catch (Exception exception)
                {
                    EventLogger.Instance.WriteException(exception);
                }
            }
            mDrivers.Clear();
        }

        /// <summary>
        /// Loads all available drivers located in current running directory.
        /// </summary>
        private void LoadDrivers()
        {
            try
            {
                string[] foundDrivers =
                    Directory.GetFiles(Environment.CurrentDirectory, "Studio.Data.Driver.*.dll");

                foreach (string driver in foundDrivers)
                {
                    // Any path containing "Abstract", including directory names, is skipped.
                    if (driver.Contains("Abstract")) continue;

                    try
                    {
                        string driverFullName = string.Empty;
                        // LoadFile loads each path into its own load context, so the same file
                        // found twice would load separately.
                        Assembly assembly = Assembly.LoadFile(driver);
                        foreach (Type type in assembly.GetTypes())
                        {
                            // Only the first type named exactly "DriverModule" is used; an
                            // assembly without one is skipped silently.
                            if (type.Name.Equals("DriverModule"
                                        , StringComparison.InvariantCulture))
                            {
                                driverFullName = type.FullName;
                                break;
                            }
                        }

                        if (string.IsNullOrEmpty(driverFullName)) continue;

                        IDriverModule module = assembly.CreateInstance(driverFullName) as IDriverModule;
                        if (module != null)
                        {
                            // A duplicate Uid throws; it is logged and the first driver with that
                            // id is kept.
                            mDrivers.Add(module.Uid, module.GetManager());
                        }
                    }
                    catch (Exception exception)
                    {
                        EventLogger.Instance.WriteException(exception);
                    }
                }
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException(exception);
            }
        }

        /// <summary>
        /// Sets current user interface language.
        /// </summary>
        /// <param name="language">Language to be set.</param>
        public void SetUILanguage(string language)
        {
            foreach (IDriverManager manager in mDrivers.Values)
            {
                try
                {
                    manager.UILanguage = language;
                }
                catch (Exception exception)
                {
                    EventLogger.Instance.WriteException(exception);
                }
            }
        }

        /// <summary>
        /// Sets the storage directory.
        /// </summary>
        /// <param name="path">Directory path to be set.</param>
        public void SetStorageDirectory(string path)
        {
            foreach (IDriverManager manager in mDrivers.Values)
            {
                try
                {
                    manager.StorageDirectory = path;
                }
                catch (Exception exception)
                {
                    EventLogger.Instance.WriteException(exception);
                }
            }
        }

        /// <summary>
        /// Gets driver manager for specified data model element.
        /// </summary>
        /// <param name="protocol">Protocol type.</param>
        /// <param name="feature">Device feature.</param>
        /// <returns>Driver manager if any; otherwise null.</returns>
        public IDriverManager GetManager(int protocol, int feature)
        {
            IDriverManager manager = null;

            Dictionary<int, IDriverManager> featureManager = null;
            if (mFeatureDrivers.TryGetValue(protocol, out featureManager))
            {
                featureManager.TryGetValue(feature, out manager);
            }

            return manager;
        }

        /// <summary>
        /// Gets driver manager for specified data model element.
        /// </summary>
        /// <param name="protocol">Protocol type.</param>
        /// <returns>Driver manager if any; otherwise null.</returns>
        public IEnumerator<IDriverManager> GetManagers(int protocol)
        {
            // Returns null rather than an empty enumerator when the protocol is unknown, so
            // callers must check for null.
            if (mFeatureDrivers.ContainsKey(protocol))
            {
                return mFeatureDrivers[protocol].Values.GetEnumerator();
            }

            return null;
        }

        /// <summary>
        /// Gets driver manager for specified data model element.
        /// </summary>
        /// <param name="protocol">Protocol type.</param>
        /// <returns>Driver manager if any; otherwise null.</returns>
        public IDriverManager GetManager(int protocol)
        {
            // Feature 1 is tried first; if nothing is registered for it, the lookup falls back to
            // the driver keyed by the protocol's DriverId.
            IDriverManager manager = GetManager(protocol, 1);
            if (manager == null)
                mDrivers.TryGetValue(new DriverId((ProtocolTypeEnum)protocol), out manager);

            return manager;
        }

        /// <summary>
        /// Gets driver manager for specified data model element.
        /// </summary>
        /// <param name="element">Data model element.</param>
        /// <returns>Driver manager if any; otherwise null.</returns>
        public IDriverManager GetManager(IElement element)
        {
            if (element == null)
                return null;

            // Find top level parent
            DataDevice device = element.GetFirstParentByType<DataDevice>();
            if (device == null)
                return null;

            // The owning device's protocol selects the driver; an element with no device ancestor
            // gets null.
            return GetManager(device.ProtocolType);
        }

        /// <summary>
        /// Gets an enumerator walking through all drivers.
        /// </summary>
        /// <returns>Enumerator of all driver.</returns>
        public IEnumerator<IDriverManager> GetEnumerator()
        {
            return mDrivers.Values.GetEnumerator();
        }
    }
}
