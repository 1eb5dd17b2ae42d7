/*
 * Validates an SCL XDocument against XSD schemas packed in a zip that is embedded as a manifest
 * resource of this assembly. Validate finds the resource by exact name, reads it into memory,
 * opens it as a zip and adds each entry ending in "xsd" under the SCL 2003 namespace. It then
 * validates the document, logging error-severity messages through the static logger. If the
 * resource is absent, nothing is validated and true is returned.
 */
using SclMng.Plugin;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;
using System;

namespace SclMng.Plugin.Sch
{ 
	public class SclSchema200317: ISchemaPlugin
	{
        public string Version { get { return "2003::"; } }

        public bool Validate( XDocument scldoc )
        {
            // Starts true, so only an error-severity callback can make the result false.
            bool ret = true;
            // minimal implementation is load xml schema to validate the document
            Assembly executingAssembly = Assembly.GetExecutingAssembly();
            string[] resourceNames = executingAssembly.GetManifestResourceNames();
            XmlSchemaSet schemaSet = new XmlSchemaSet();

            foreach ( string resourceName in resourceNames )
            {
                if (resourceName.Equals("IEC_61850-6.2003.SCL.1.7"))
                {
                    BinaryReader sr = new BinaryReader(executingAssembly.GetManifestResourceStream(resourceName));

                    MemoryStream mstream = new MemoryStream();
                    BinaryWriter mwriter = new BinaryWriter(mstream);
                    mwriter.Write(sr.ReadBytes((int)sr.BaseStream.Length));
                    ZipArchive zip = new ZipArchive(mstream, ZipArchiveMode.Read);
                    foreach ( ZipArchiveEntry entry in zip.Entries )
                    {
                        // Lowercasing first means an entry named "Main.XSD" is also added.
                        if (entry.FullName.ToLower().EndsWith("xsd"))
                        {
                            using (Stream entryStream = entry.Open())
                            {
                                schemaSet.Add("http://www.iec.ch/61850/2003/SCL", XmlReader.Create(entryStream));
                            }
                        }
                    }

                    scldoc.Validate(schemaSet, (o, e) => {
                        // Warnings are ignored; each error is logged separately, so one document
                        // can log several messages.
                        if (e.Severity == XmlSeverityType.Error)
                        {
                            logger.Error(e.Message);
                            ret = false;
                        }
                    });
                    mwriter.Flush();
                    mwriter.Close();

                }
            }

            return ret;
        }
        #region private field
        private static NLog.Logger logger = NLog.LogManager.GetCurrentClassLogger();
        #endregion

    }
}
