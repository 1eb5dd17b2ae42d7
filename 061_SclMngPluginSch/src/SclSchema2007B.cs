/*
 * Validates an SCL document against XSD schemas stored as zip archives embedded in the assembly's
 * resources. For each resource whose name contains the 2007B marker, the resource is copied into
 * memory and opened as a zip, and every scl_*.xsd entry is added to one schema set under the SCL
 * namespace. The document is then validated against that set.
 */
using System;
using System.Reflection;
using System.IO;
using System.IO.Compression;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Linq;

using NLog;

namespace SclMng.Plugin.Sch
{
    public class SclSchema2007B : ISchemaPlugin
    {
        private static NLog.Logger logger = LogManager.GetCurrentClassLogger();

        public string Version 
        {
            get 
            {
                return "2007:B:";
            }
        }

        /// <summary>
        /// Validate XMLDocument against SCL Schema (2007B)
        /// </summary>
        /// <param name="scldoc">XMLDocument to validate</param>
        public bool Validate(XDocument scldoc)
        {
            // The result starts true and becomes false only in the validation callback, so if no
            // resource matches, the method returns true.
            bool b_retc = true;

            //// Retrieve schema names ////
            Assembly assembly_name = Assembly.GetExecutingAssembly();

            // Copy MemoryStream of SCL Schemas from Ressources 
            string[] schemastreams = assembly_name.GetManifestResourceNames();
            
            // Fill Memorystream with schemas and search for requested schema 
            XmlSchemaSet schc = new XmlSchemaSet(); 

            foreach (string item in schemastreams)
            {
                if (item.Contains("IEC_61850-6.2009.SCL.2007B"))
                {
                    BinaryReader br = new BinaryReader(assembly_name.GetManifestResourceStream(item));

                    MemoryStream memstream = new MemoryStream();

                    BinaryWriter bw = new BinaryWriter(memstream);

                    // The whole resource is copied into memory, so the zip can be read from a
                    // seekable stream.
                    bw.Write(br.ReadBytes((int)br.BaseStream.Length));

                    ZipArchive archive = new ZipArchive(memstream, ZipArchiveMode.Read);

                    foreach (ZipArchiveEntry entry in archive.Entries)
                    {
                        // Entry names are lowercased first, so "SCL_Enums.xsd" matches as well as
                        // "scl_enums.xsd".
                        if (entry.Name.ToLower().EndsWith(".xsd") && entry.Name.ToLower().StartsWith("scl_"))
                        {
                            using (Stream schemastream = entry.Open())
                            {
                                schc.Add("http://www.iec.ch/61850/2003/SCL", XmlReader.Create(schemastream));
                            }
                        }
                    }

                    // Because a handler is passed, validation problems are reported to the
                    // callback instead of being thrown, and any such report makes the result
                    // false.
                    scldoc.Validate(schc, (o, e) =>
                    {
                        b_retc = false;
                    });

                    bw.Flush();
                    bw.Close();

                }
            }

            return b_retc;
        }
    }
}
