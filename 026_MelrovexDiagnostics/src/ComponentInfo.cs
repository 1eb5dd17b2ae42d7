/*
 * Checks that an installed component matches expectations by comparing registry-held values with
 * expected ones. CheckComponent runs the path check first and the registry value checks second,
 * and it stops at the first failure. ComponentPath must be set before the check runs, since the
 * path check reads it without a null test.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Melrovex.Registry;

namespace Melrovex.Diagnostics
{
    public class ComponentInfo
    {
        private ExpectedStringRegistryValue mComponentPath;
        public ExpectedStringRegistryValue ComponentPath
        {
            get { return mComponentPath; }
            set { mComponentPath = value; }
        }

        private List<ExpectedStringRegistryValue> mComponentRegistryValues;
        public List<ExpectedStringRegistryValue> ComponentRegistryValues
        {
            get { return mComponentRegistryValues; }
        }

        public ComponentInfo()
        {
            mComponentRegistryValues = new List<ExpectedStringRegistryValue>();
        }

        public bool CheckComponent()
        {
            if (!CheckComponentPath())
            {
                return false;
            }
            if (!CheckComponentRegistryValues())
            {
                return false;
            }
            return true;
        }

        protected bool CheckComponentPath()
        {
            // Fails when either the expected or the actual path is empty, so an unset registry
            // value counts as a mismatch, not an error.
            if (string.IsNullOrEmpty(ComponentPath.ExpectedValue))
            {
                return false;
            }
            if (String.IsNullOrEmpty(((RegistryValue)ComponentPath).ValueAsString))
            {
                return false;
            }

            // FileInfo resolves relative paths against the current directory, so the two paths are
            // compared as full paths. Only the expected file has to exist on disk.
            FileInfo expectedPath = new FileInfo(ComponentPath.ExpectedValue);
            FileInfo actualPath = new FileInfo(((RegistryValue)ComponentPath).ValueAsString);
            if (!expectedPath.Exists)
            {
                return false;
            }
            // The comparison ignores case, so C:\Lib\a.dll and c:\lib\A.DLL count as equal.
            if (!(expectedPath.FullName.Equals(actualPath.FullName, StringComparison.CurrentCultureIgnoreCase)))
            {
                return false;
            }
            return true;
        }

        protected bool CheckComponentRegistryValues()
        {
            // An empty list passes, and the first value whose Matches returns false ends the loop.
            foreach (ExpectedStringRegistryValue value in ComponentRegistryValues)
            {
                if (!value.Matches())
                {
                    return false;
                }
            }
            return true;
        }
    }
}
