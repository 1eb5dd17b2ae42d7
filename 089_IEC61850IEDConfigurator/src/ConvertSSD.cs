using System;
using System.IO;
using System.Xml;

namespace IEC61850_IED_Configurator
{
	/// <summary>
	/// Rewrites the SCL root revision attribute to "B", writing to a ".chg" copy so the source file
	/// is never modified.
	/// </summary>
	public class ConvertSSD
	{
		private XmlTextReader reader;
		private XmlDocument doc;
		private XmlElement root;
		private XmlNamespaceManager nsmgr;

		// the main function
		public string Change2RevisionB(string fileToChange)
		{
			bool result = false;
			// Any existing ".chg" file is deleted and replaced by a fresh copy.
			string fileName = fileToChange + ".chg";

			// if the file already exists, delete it
			if (File.Exists(fileName))
			{
				File.Delete(fileName);
			}

			//copy the original
			File.Copy(fileToChange, fileName);

			FileInfo fi = new FileInfo(fileName);

			// make sure it is not read only
			if (fi.IsReadOnly)
			{
				fi.IsReadOnly = false;
			}

			//open the file
			result = Open(fileToChange);
            if (result)
			{
				//set the new revision name
				SetRevision("B");

				//save the file.
                try
                {
                    doc.Save(fileName);
                }
                catch
                {
                    result = false;
                }

                //clean up
                Close();
            }

			// signal success or failure by returning the new filename or the 
			// unmodified filename.
			if (result)
			{
				return fileName;
			}
			else
			{
				return fileToChange;
			}
		}

		// check if the file was revision "A"
		public bool HasRevisionA(string file)
		{
			bool result = false;

			// open the file
			if (Open(file))
			{
				// A file that can't be loaded, or has no revision attribute, yields "" and so
				// reports false.
				if (GetRevision().Equals("A"))
				{
					result = true;
				}
				Close();
			}

			return result;
		}

		// read the SCL revision
		private string GetRevision()
		{
			string revision = "";

			// expect this to fail if the file is badly formatted	
			try
			{
				if (root != null)
				{
					// get the 1st node that has the revision attribute 
					XmlNode nd = root.SelectSingleNode("/ns:SCL/@revision", nsmgr);
					if (nd != null)
					{
						// return the value
						revision = nd.InnerText;
					}
				}
			}
			catch (Exception)
			{
				// badly formatted file.
			}

			return revision;
		}

		// set the SCL revision
		private bool SetRevision(string revision)
		{
			bool result = false;

			// expect this to fail if the file is badly formatted	
			try
			{
				if (root != null)
				{
					// get the 1st node that has the revision attribute 
					XmlNode nd = root.SelectSingleNode("/ns:SCL/@revision", nsmgr);
					if (nd != null)
					{
						// set the value
						nd.InnerText = revision;
						result = true;
					}
				}
			}
			catch (Exception)
			{
				// badly formatted file.
			}

			return result;
		}

		private bool Open(string file)
		{
			bool result = false;

			// expect this to fail if the file is badly formatted	
			try
			{
				reader = new XmlTextReader(file);
				// do not resolve external entities
				reader.XmlResolver = null;

				//Cleans up whitespace or any errors in file.
				doc = new XmlDocument();
				doc.XmlResolver = null;
				// Whitespace is preserved so the saved copy differs from the source only in the
				// revision attribute.
				doc.PreserveWhitespace = true;
				doc.Load(reader);
                

                //Grab namespace and root element for use with XPath later
                nsmgr = new XmlNamespaceManager(doc.NameTable);
                nsmgr.AddNamespace("ns", "http://www.iec.ch/61850/2003/SCL");
                
                root = doc.DocumentElement;

                result = true;
			}
			catch (Exception)
			{
				// badly formatted file.
			}

			return result;
		}

		private void Close()
		{
			// Only the reader is released; doc and nsmgr stay in place until the next Open.
			if (reader != null)
			{
				reader.Close();
			}
		}
	}
}
