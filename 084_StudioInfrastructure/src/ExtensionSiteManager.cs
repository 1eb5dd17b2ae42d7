/*
 * Maps site names to the objects that host extensions. A name and an object may each be registered
 * only once. Lookups by an unknown name return null, and unregistering an unknown name does
 * nothing.
 */
using System;
using System.Collections.Generic;

namespace Studio.Infrastructure
{
    public class ExtensionSiteManager : IExtensionSiteManager
    {
        private Dictionary<String, Object> mSites = new Dictionary<String, Object>();
        
        public void RegisterSite(string name, object extensionSite)
        {
            // ContainsValue scans every entry, so the same object cannot be registered under a
            // second name. A name or object conflict throws a plain Exception.
            if (!this.mSites.ContainsValue(extensionSite) && !this.mSites.ContainsKey(name))
            {
                this.mSites.Add(name, extensionSite);
            }
            else
            {
                throw new Exception("Site already registered");
            }
        }

        public void UnregisterSite(string name)
        {
            if (this.mSites.ContainsKey(name))
                this.mSites.Remove(name);
        }

        public Object this[string name]
        {
            get
            {
                if (this.mSites.ContainsKey(name))                
                    return this.mSites[name];                
                return null;
            }
        }

        public bool Contains(string name)
        {
            return this.mSites.ContainsKey(name);
        }

    }
}
