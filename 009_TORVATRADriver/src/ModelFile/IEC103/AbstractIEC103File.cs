/*
 * Base class of the IEC 103 model files, with a factory that picks the concrete type from a file
 * type string.
 */
using System;
using TORVATRA.Driver.Abstract;
using System.Xml.Serialization;
using TORVATRA.Driver.Interface;
using TORVATRA.Logger;

namespace TORVATRA.Driver.ModelFile.IEC103
{
	[Serializable]	
    public abstract class AbstractIEC103File : AbstractModelFile
    {
        public static IModelFile CreateIECFile(string fileType)
        {
            IModelFile newFile = null;

            // Matching ignores case, so bin gives IEC103BIN. Any other type gives a plain IEC103,
            // and a null type throws on ToUpper.
            switch (fileType.ToUpper())
            {
                case "BIN":
                    newFile = new IEC103BIN();
                    break;
                case "ICD":
                    newFile = new IEC103ICD();
                    break;
                default:
                    newFile = new IEC103();
                    break;
            }

            return newFile;
        }

        protected AbstractIEC103File()
        {
        }
    }
}
