/*
 * Rewrites assembly codeBase paths in an XML config file so that they point into a given install
 * directory. Update loads the file, takes the first assemblyBinding element and walks its
 * dependentAssembly children down to their codeBase elements. Each href is replaced with the
 * install directory joined to the href's file name. The file is saved only when at least one href
 * changed, and a missing file or any exception is silently ignored.
 */
using System;
using System.IO;
using System.Xml;

namespace Melrovex.Tools.IEDCAssemblyBindingPathsUpdater
{
    class Updater
    {
        /// <summary>
        /// The helpers below compare these names case-insensitively, but GetElementsByTagName
        /// matches the assemblyBinding name exactly.
        /// </summary>
        const string TagAssemblyBinding = "assemblyBinding";
        const string TagDependentAssembly = "dependentAssembly";
        const string TagAssemblyIdentity = "assemblyIdentity";
        const string TagCodeBase = "codeBase";
        const string AttName = "name";
        const string AttHref = "href";

        public static void Update(string configPath, string installPath)
        {
            if(!File.Exists(configPath))
            {
                return;
            }

            try
            {
                XmlDocument doc = new XmlDocument();
                // With no resolver, Load does not fetch external DTDs or entities referenced by
                // the file.
                doc.XmlResolver = null;
                doc.Load(configPath);
                // Matches on the qualified name anywhere in the document, and only the first match
                // is processed, so any later assemblyBinding elements stay as they are.
                XmlNodeList assemblyBindingNodes = doc.GetElementsByTagName(TagAssemblyBinding);
                if(assemblyBindingNodes.Count == 0)
                {
                    return;
                }
                bool isUpdated = UpdateAssemblyBindingsNode(assemblyBindingNodes[0], installPath);
                if(isUpdated)
                {
                    // An unchanged file is not rewritten.
                    doc.Save(configPath);
                }
            }
            catch
            {
                // ignore
            }
        }

        private static bool UpdateAssemblyBindingsNode(XmlNode assemblyBindingsNode, string installPath)
        {
            if(assemblyBindingsNode == null || assemblyBindingsNode.ChildNodes == null)
            {
                return false;
            }
            XmlNodeList childNodes = assemblyBindingsNode.ChildNodes;
            if(childNodes == null)
            {
                return false;
            }
            bool isUpdated = false;
            foreach(XmlNode node in childNodes)
            {
                if(node.Name.Equals(TagDependentAssembly, StringComparison.InvariantCultureIgnoreCase))
                {
                    bool ret = UpdateDependentAssemblyNode(node, installPath);
                    // Once true it stays true, and because the call above has already run, every
                    // dependentAssembly child is still processed.
                    isUpdated = isUpdated ? true : ret;
                }
            }
            return isUpdated;
        }

        private static bool UpdateDependentAssemblyNode(XmlNode dependentAssemblyNode, string installPath)
        {
            if(dependentAssemblyNode == null || !dependentAssemblyNode.Name.Equals(TagDependentAssembly, StringComparison.InvariantCultureIgnoreCase))
            {
                return false;
            }
            XmlNodeList childNodes = dependentAssemblyNode.ChildNodes;
            if(childNodes == null)
            {
                return false;
            }
            bool isUpdated = false;
            foreach(XmlNode node in childNodes)
            {
                if(node.Name.Equals(TagCodeBase, StringComparison.InvariantCultureIgnoreCase))
                {
                    isUpdated = UpdateCodeBaseNode(node, installPath);
                    // Only the first codeBase is considered, so if it has no href the result is
                    // false and any later codeBase is ignored.
                    break;
                }
            }
            return isUpdated;
        }

        private static bool UpdateCodeBaseNode(XmlNode codeBaseNode, string installPath)
        {
            if(codeBaseNode == null || !codeBaseNode.Name.Equals(TagCodeBase, StringComparison.InvariantCultureIgnoreCase) || codeBaseNode.Attributes[AttHref] == null)
            {
                return false;
            }
            // For example, an href of C:\old\bin\Foo.dll with an installPath of D:\app becomes
            // D:\app\Foo.dll, a plain path whatever form the old href had.
            string fileName = Path.GetFileName(codeBaseNode.Attributes[AttHref].Value);
            codeBaseNode.Attributes[AttHref].Value = Path.Combine(installPath, fileName);
            return true;
        }

        /// <summary>
        /// Returns true only when the attribute exists and its value equals expectedValue ignoring
        /// case, and returns false for a null node or an empty name or expected value.
        /// </summary>
        private static bool CheckNodeAttValue(XmlNode node, string attName, string expectedValue)
        {
	        if(node == null || node.Attributes == null || string.IsNullOrEmpty(attName) || string.IsNullOrEmpty(expectedValue) || node.Attributes[attName] == null)
            {
                return false;
            }
            if(node.Attributes[attName].Value.Equals(expectedValue, StringComparison.InvariantCultureIgnoreCase))
            {
                return true;
            }
            return false;
        }

    }
}
