/*
 * Reads the program's configuration from config.xml beside the executing assembly and hands it
 * back partly through the caller's collections and partly through its own properties. Load makes
 * two passes over the same file. First, a forward-only XmlReader walks the settings block and then
 * the directories block, which must come in that order right inside the configuration element.
 * Then the whole file is loaded as an XmlDocument, where XPath queries read the editors and the
 * three installation default paths. Any exception during either pass turns into a false result,
 * and collections that were already cleared or partly filled stay that way.
 */
using System;
using System.IO;
using System.Reflection;
using System.Collections.Generic;
using System.Xml;


namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
	/// <summary>
	/// Class defining configuration file behavior
	/// </summary>
	internal class ConfigFile
	{
		/// <summary>
		/// Default configuration file path
		/// </summary>
		private static readonly String DefaultPath = Path.Combine(
			Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "config.xml");
		
		/// <summary>
		/// BackupDir and LogPath come from the two named settings. The three installation paths
		/// come from the paths node.
		/// </summary>
		internal string BackupDir { get; private set; }
		internal string LogPath { get; private set; }
		internal string PreRebrInstDefPath { get; private set; }
		internal string DebrandedInstDefPath { get; private set; }
		internal string BrandedInstDefPath { get; private set; }
		
		/// <summary>
		/// Default configuration file constructor
		/// </summary>
		internal ConfigFile()
		{
			// The properties start empty so that callers never see null, even before Load
			// succeeds.
			BackupDir = string.Empty;
			LogPath = string.Empty;
			PreRebrInstDefPath = string.Empty;
			DebrandedInstDefPath = string.Empty;
			BrandedInstDefPath = string.Empty;
		}
		
		/// <summary>
		/// Loads all settings, directories, editor details and installation default paths
		/// </summary>
		/// <param name="settingsDict">
		/// Settings dictionary to be filled with loaded settings
		/// </param>
		/// <param name="directoriesList">
		/// Directories list collecting list of all directories 
		/// and list of all special files in them (e.g. ignored files, connection files, etc.)
		/// </param>
		/// <param name="editorsList">
		/// Editors list storing details about each editor 
		/// (info whether it's removed from Studio, Studio-related path variables, arguments, etc.)
		/// </param>
		/// <returns>True if loading is successful, false otherwise</returns>
		internal bool Load(Dictionary<string, string> settingsDict, List<ConfigurationDirectory> directoriesList,
			List<ConfigurationEditor> editorsList)
		{
			// A missing file returns false before the caller's collections are cleared, so they
			// keep whatever they held.
			if (!File.Exists(DefaultPath))
				return false;
			
			// Clearing first means a repeated Load call does not append duplicates.
			directoriesList.Clear();
			settingsDict.Clear();
			editorsList.Clear();
			
			XmlReaderSettings settings = new XmlReaderSettings();
			try
			{
				// use XmlReader to read settings and directories
				XmlReader reader = XmlReader.Create(DefaultPath, settings);
				// 'configuration' node
				reader.ReadStartElement(ConfigTags.TagNodeConfiguration);
				// 'settings' node
				reader.ReadStartElement(ConfigTags.TagNodeSettings);
				// LoadSettings stops while the reader sits on the settings end tag, so
				// ReadEndElement can consume exactly that tag.
				LoadSettings(settingsDict, reader);
				reader.ReadEndElement();
				// 'directories' node
				reader.ReadStartElement(ConfigTags.TagNodeDirectories);
				// LoadDirectories likewise returns on the directories end tag, which
				// ReadEndElement then consumes.
				LoadDirectories(directoriesList, reader);
				reader.ReadEndElement();
				
				// use XmlDocument to read editors and installation default paths
				XmlDocument doc = new XmlDocument();
				// With no resolver, loading the document does not fetch external DTDs or entities.
				doc.XmlResolver = null;
				doc.Load(DefaultPath);
				// editors
				LoadEditors(editorsList, doc);
				// installation default paths
				const string NodesPath = ConfigTags.TagNodeConfiguration + "/" + ConfigTags.TagNodePaths + "/";
				// If any of the three path nodes is absent, SelectSingleNode returns null and
				// InnerText throws. The catch below then makes Load return false, so all three
				// nodes are required.
				PreRebrInstDefPath = doc.SelectSingleNode(NodesPath +
				                                          ConfigTags.TagNodePreRebrInstDefaultPath).InnerText;
				DebrandedInstDefPath = doc.SelectSingleNode(NodesPath +
				                                            ConfigTags.TagNodeDebrInstDefaultPath).InnerText;
				BrandedInstDefPath = doc.SelectSingleNode(NodesPath +
				                                          ConfigTags.TagNodeBrandedInstDefaultPath).InnerText;
				return true;
			}
			catch
			{
				// nothing to do here
			}
			// This line is reached only when an exception was thrown above.
			return false;
		}
		
		/// <summary>
		/// Reads setting elements until the first end tag that is not a setting end tag, normally
		/// the settings end tag. A missing name or value attribute becomes an empty string.
		/// </summary>
		private bool LoadSettings(Dictionary<string, string> settingsDict, XmlReader reader)
		{
			while (reader.Read())
			{
				switch (reader.NodeType)
				{
					case XmlNodeType.Element:
						if (!ConfigTags.TagNodeSetting.Equals(reader.Name))
							break;
						
						string settingName = GetStringAttr(reader, ConfigTags.TagAttrName);
						string settingValue = GetStringAttr(reader, ConfigTags.TagAttrValue);

						// backupDir and logPath go into properties, and a later duplicate
						// overwrites an earlier one. All other names go to the dictionary, where
						// the first occurrence wins: two settings named "x" keep the first value.
						switch (settingName)
						{
							case ConfigTags.TagBackupDir:
								BackupDir = settingValue;
								break;
							case ConfigTags.TagLogPath:
								LogPath = settingValue;
								break;
							default:
								if (! settingsDict.ContainsKey(settingName))
									settingsDict.Add(settingName, settingValue);
								break;
						}
						
						// GetStringAttr leaves the reader on an attribute. Moving back to the
						// element restores normal Read progression and element-based checks.
						reader.MoveToElement();
						break;
					
					case XmlNodeType.EndElement:
						if (! ConfigTags.TagNodeSetting.Equals(reader.Name))
							return true;
						break;
				}
			}
			return true;
		}
		
		/// <summary>
		/// configItem is the directory currently being read, and the special-file elements that
		/// follow attach to it. A special-file element with a non-empty name that comes before any
		/// directory element meets a null configItem and throws, which makes Load return false.
		/// </summary>
		private static bool LoadDirectories(List<ConfigurationDirectory> directoriesList, XmlReader reader)
		{
			ConfigurationDirectory configItem = null;
			while (reader.Read())
			{
				switch (reader.NodeType)
				{
					case XmlNodeType.Element:
						switch (reader.Name)
						{
							case ConfigTags.TagNodeDirectories:
								if (reader.IsEmptyElement)
									return true;
								break;
							
							// The directory object is added to the list when its end tag is
							// seen, or at once for a self-closing directory element.
							case ConfigTags.TagNodeDir:
								string dirAppPath = GetStringAttr(reader, ConfigTags.TagAttrAppPath);
								string dirPreRebrAppPath = GetStringAttr(reader, ConfigTags.TagAttrPreRebrAppPath);
								string dirBackupPath = GetStringAttr(reader, ConfigTags.TagAttrBackupPath);
								string dirDebrandedAppPath = GetStringAttr(reader, ConfigTags.TagAttrDebrandedAppPath);
							
								configItem = new ConfigurationDirectory(
									dirAppPath, dirPreRebrAppPath, dirBackupPath, dirDebrandedAppPath);
								
								// IsEmptyElement is false while the reader is on an attribute, so
								// without this move a self-closing directory element would never
								// be added.
								reader.MoveToElement();
								if (reader.IsEmptyElement)
									directoriesList.Add(configItem);
								break;
							
							case ConfigTags.TagNodeIgnoredFile:
								string ignoredFileName = GetStringAttr(reader, ConfigTags.TagAttrName);
								CollectSpecialFile(configItem, ignoredFileName, SpecialFileTreatment.DoNotCopy);
								
								reader.MoveToElement();
								break;
							
							case ConfigTags.TagNodeUserConfigFile:
								string userConfigFileName = GetStringAttr(reader, ConfigTags.TagAttrName);
								CollectSpecialFile(configItem, userConfigFileName, SpecialFileTreatment.UserConfig);
								
								reader.MoveToElement();
								break;

							case ConfigTags.TagNodePredefinedConnectionFile:
								string predefinedConnectionFileName = GetStringAttr(reader, ConfigTags.TagAttrName);
								CollectSpecialFile(configItem, predefinedConnectionFileName,
									SpecialFileTreatment.PredefinedConnection);

								break;
							
							case ConfigTags.TagNodeDefaultConnectionFile:
								string defaultConnectionFileName = GetStringAttr(reader, ConfigTags.TagAttrName);
								CollectSpecialFile(configItem, defaultConnectionFileName,
									SpecialFileTreatment.DefaultConnection);
								
								reader.MoveToElement();
								break;
							
							case ConfigTags.TagNodeScanNetworkConnectionFile:
								string scanNetConnectionFileName = GetStringAttr(reader, ConfigTags.TagAttrName);
								CollectSpecialFile(configItem, scanNetConnectionFileName,
									SpecialFileTreatment.ScanNetworkConnection);
								
								reader.MoveToElement();
								break;
							
							case ConfigTags.TagNodeExternalEditorsFile:
								string externalEditorsFileName = GetStringAttr(reader, ConfigTags.TagAttrName);
								CollectSpecialFile(configItem, externalEditorsFileName,
									SpecialFileTreatment.ExternalEditor);
								
								reader.MoveToElement();
								break;
						}
						break;
					
					case XmlNodeType.EndElement:
						switch (reader.Name)
						{
							case ConfigTags.TagNodeDir:
								// A directory with children is added here at its end tag. A
								// self-closing directory has no end tag and was already added when
								// its start tag was read, so each directory is added once.
								directoriesList.Add(configItem);
								break;
							
							case ConfigTags.TagNodeDirectories:
								// finished
								return true;
						}
						break;
				}
			}
			return true;
		}
		
		/// <summary>
		/// An empty or missing name adds nothing, so the directory's special-file list holds only
		/// named entries.
		/// </summary>
		private static void CollectSpecialFile(ConfigurationDirectory configDir, String fileName, SpecialFileTreatment specialFileTreatment)
		{
			// skip empty values
			if (string.IsNullOrEmpty(fileName))
				return;
			
			// everything ok? add item to ignored/config lists...
			SpecialFile specFile = new SpecialFile(fileName, specialFileTreatment);
			configDir.CollectSpecialFile(specFile);
		}
		
		/// <summary>
		/// Every editor element must carry all seven attributes, because a missing one makes
		/// Attributes return null and InnerText throw, failing the whole Load.
		/// </summary>
		private static void LoadEditors(List<ConfigurationEditor> editorsList, XmlDocument doc)
		{
			// editors
			const string NodesPath = ConfigTags.TagNodeConfiguration + "/" + ConfigTags.TagNodeEditors + "/" +
			                         ConfigTags.TagNodeEditor;
			XmlNodeList nodesList = doc.SelectNodes(NodesPath);
			foreach (XmlNode item in nodesList)
			{
				string editorId = item.Attributes[ConfigTags.TagAttrId].InnerText;
				string editorName = item.Attributes[ConfigTags.TagAttrName].InnerText;
				string editorPreV400SubPath = item.Attributes[ConfigTags.TagAttrPreV400SubPath].InnerText;
				string editorPreV500SubPath = item.Attributes[ConfigTags.TagAttrPreV500SubPath].InnerText;
				string editorSubPath = item.Attributes[ConfigTags.TagAttrSubPath].InnerText;
				string editorArgs = item.Attributes[ConfigTags.TagAttrArguments].InnerText;
				// The editor counts as removed only when the attribute text equals "True" ignoring
				// case. For example, "true" gives true, while "yes" or "1" gives false.
				bool editorRemoved = bool.TrueString.Equals(item.Attributes[ConfigTags.TagAttrRemoved].InnerText,
					StringComparison.InvariantCultureIgnoreCase);
				editorsList.Add(new ConfigurationEditor(
					editorId, editorName, editorArgs, editorPreV400SubPath, editorPreV500SubPath,
					editorSubPath, editorRemoved));
			}
		}
		
		/// <summary>
		/// When the attribute exists, the reader is left positioned on it, so callers move back to
		/// the element afterwards. When the attribute is absent, the position is unchanged.
		/// </summary>
		private static string GetStringAttr(XmlReader reader, string attr)
		{
			try
			{
				if (reader.MoveToAttribute(attr))
					return reader.ReadContentAsString();
			}
			catch
			{
				// nothing to do here
			}
			
			// A missing attribute and an unreadable one both yield an empty string, never null.
			return string.Empty;
		}
	}
}
