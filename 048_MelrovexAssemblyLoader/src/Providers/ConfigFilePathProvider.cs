/*
 * Resolves assembly requests from an XML file laid out like configuration binding entries, where
 * each dependentAssembly gives an identity through assemblyIdentity and a version and file path
 * through codeBase. The constructor parses the file once and keeps only entries whose file holds
 * an assembly matching the configured identity. ResolvePath compares a requested display name
 * against those entries in file order.
 */
using Melrovex.AssemblyLoader.Interfaces;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Xml;

namespace Melrovex.AssemblyLoader.Providers
{
    public class ConfigFilePathProvider : IAssemblyPathProvider
    {
        /// <summary>
        /// Entries accepted by ReadConfiguration, in document order; ResolvePath searches them
        /// front to back.
        /// </summary>
        private List<AssemblyName> assemblyNames = new List<AssemblyName>();
        private string configFilePath;

        private XmlReaderSettings readerSettings;
        private XmlReader reader;

        public ConfigFilePathProvider(string path)
        {
            configFilePath = path;

            try
            {
                readerSettings = new XmlReaderSettings();
                reader = XmlReader.Create(configFilePath, readerSettings);
            }
            catch { }

            // If the reader could not be created it stays null, ReadConfiguration adds nothing,
            // and this provider resolves no requests.
            ReadConfiguration();
        }

        private void ReadConfiguration()
        {
            // name is the entry being built and canAdd says whether it is still valid. Both are
            // reset at each dependentAssembly start tag, and once canAdd turns false the remaining
            // children of that entry are skipped.
            AssemblyName name = null;
            bool canAdd = true;
            if (reader != null)
            {
                while (reader.Read())
                {
                    switch (reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (reader.Name)
                            {
                                case "dependentAssembly":
                                    name = new AssemblyName();
                                    canAdd = true;
                                    break;
                                case "assemblyIdentity":
                                    if (canAdd)
                                    {
                                        canAdd = ReadAssemblyIdentityElement(name);
                                    }
                                    break;
                                case "codeBase":
                                    if (canAdd)
                                    {
                                        canAdd = ReadCodeBaseElement(name);
                                    }
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            switch (reader.Name)
                            {
                                case "dependentAssembly":
                                    if (canAdd)
                                    {
                                        try
                                        {
                                            // The entry is kept only when an href was given and
                                            // the file there is an assembly whose name
                                            // ReferenceMatchesDefinition accepts against the
                                            // configured identity; GetAssemblyName throws for a
                                            // missing or non-assembly file, and the catch turns
                                            // that into a rejection.
                                            if (name.CodeBase != null)
                                            {
                                                var codeBaseAssemblyName = AssemblyName.GetAssemblyName(name.CodeBase);
                                                canAdd = AssemblyName.ReferenceMatchesDefinition(name, codeBaseAssemblyName);
                                            }
                                            else
                                            {
                                                canAdd = false;
                                            }
                                        }
                                        catch
                                        {
                                            canAdd = false;
                                        }                                        
                                    }

                                    if (canAdd)
                                    {
                                        assemblyNames.Add(name);
                                    }
                                    break;
                            }
                            break;
                    }                    
                }
            }
        }

        /// <summary>
        /// Fills the name, public key token and culture from the current element's attributes. An
        /// absent attribute leaves that part unset without failing, while a value that cannot be
        /// parsed makes the result false.
        /// </summary>
        public bool ReadAssemblyIdentityElement(AssemblyName assemblyName)
        {
            bool result = true;
            if (reader.MoveToAttribute("name"))
            {
                try
                {
                    assemblyName.Name = reader.ReadContentAsString();                    
                }
                catch
                {
                    result = false;   
                }                             
            }
            if (reader.MoveToAttribute("publicKeyToken"))
            {
                try
                {
                    // A public key token is 8 bytes, written as 16 hex digits, so at most 8 bytes
                    // are read.
                    byte[] buffer = new byte[8];
                    reader.ReadContentAsBinHex(buffer, 0, 8);
                    assemblyName.SetPublicKeyToken(buffer);                    
                }
                catch
                {
                    result = false;   
                }                
            }
            if (reader.MoveToAttribute("culture"))
            {
                try
                {
                    string cultureName = reader.ReadContentAsString();
                    // The word neutral, in any letter case, becomes the empty culture name, which
                    // gives the invariant culture.
                    if (string.Compare(cultureName, "neutral", StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        cultureName = string.Empty;
                    }
                    assemblyName.CultureInfo = new CultureInfo(cultureName);
                }
                catch
                {
                    result = false;   
                }               
            }
            return result;
        }

        /// <summary>
        /// Reads the version and href of the current codeBase element; href is stored as written
        /// and later used directly as a file path.
        /// </summary>
        public bool ReadCodeBaseElement(AssemblyName assemblyName)
        {
            bool result = true;
            if (reader.MoveToAttribute("version"))
            {
                try
                {
                    assemblyName.Version = new Version(reader.ReadContentAsString());
                }
                catch
                {
                    result = false;   
                }                
            }
            if (reader.MoveToAttribute("href"))
            {
                try
                {
                    assemblyName.CodeBase = reader.ReadContentAsString();                    
                }
                catch
                {
                    result = false;   
                }                
            }
            return result;
        }

        /// <summary>
        /// A request that is not a valid display name yields null.
        /// </summary>
        public string ResolvePath(string assemblyName)
        {
            AssemblyName requestingAssemblyName = null;
            try
            {
                requestingAssemblyName = new AssemblyName(assemblyName);
            }
            catch
            {
                return null;
            }

            foreach (AssemblyName definitionAssemblyName in assemblyNames)
            {
                // Only the first matching entry is considered: its CodeBase is returned if the
                // file exists, otherwise null, without trying later entries. A relative CodeBase
                // is checked against the current directory.
                if (AssemblyName.ReferenceMatchesDefinition(requestingAssemblyName, definitionAssemblyName))
                {
                    if (File.Exists(definitionAssemblyName.CodeBase))
                    {
                        return definitionAssemblyName.CodeBase;                        
                    }
                    else
                    {
                        return null;
                    }
                }
            }            
            return null;
        }
    }
}
