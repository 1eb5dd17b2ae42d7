using System;
using System.IO;

namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
	/// <summary>
	/// Class defining configuration of (proprietary) editors being part of Studio
	/// </summary>
	public class ConfigurationEditor
	{
		/// <summary>
		/// Configuration editor constructor
		/// </summary>
		/// <param name="editorId">
		/// Editor GUID
		/// </param>
		/// <param name="name">
		/// Editor (file) name
		/// </param>
		/// <param name="arguments">
		/// Editor arguments (used mostly for console editors)
		/// </param>
		/// <param name="preV400SubPath">
		/// Sub path to editor (file) used in Studio versions prior to Studio 4.0
		/// </param>
		/// <param name="preV500SubPath">
		/// Sub path to editor (file) used in Studio versions prior to Studio 5.0
		/// </param>
		/// <param name="subPath">
		/// Sub path to editor (file) used in Studio versions >= Studio 5.0 (current version)
		/// </param>
		/// <param name="removed">
		/// True if editor is removed from Studio (deprecated, not used anymore) or false otherwise
		/// </param>
		public ConfigurationEditor(
				string editorId,
				string name,
				string arguments,
				string preV400SubPath,
				string preV500SubPath,
				string subPath,
		    	bool removed)
		{
			EditorId = editorId;
			Name = name;
			Arguments = arguments;
			PreV400SubPath = preV400SubPath;
			PreV500SubPath = preV500SubPath;
			SubPath = subPath;
			RemovedFromLANRATEC = removed;
		}
		
		// auto-properties
		public string EditorId { get; private set; }
		public string Name { get; private set; }
		public string Arguments { get; private set; }
		public string SubPath { get; private set; }
		public string PreV400SubPath { get; private set; }
		public string PreV500SubPath { get; private set; }
		public bool RemovedFromLANRATEC { get; private set; }

		/// <summary>
		/// Constructs configuration editor path according to parameters passed with command line 
		/// when program was run, configuration file and editor information from configuration file.
		/// Example of such path: "C:\Program Files\Zallanex Electric\FennoZa S&T\Tools\MACRODEF.exe"
		/// </summary>
		/// <remarks>
		/// Path constructed with this method serves for accessing locations of editors set in configuration file.
		/// </remarks>
		/// <param name="conf">
		/// Program configuration (details on configuration file)
		/// </param>
		/// <param name="workMode">
		/// Work mode: Specifies whether work is related with previous/current release/Tortenor Studio
		/// </param>
		/// <param name="useRestoreParams">
		/// True if configuration editor path should use _restore_ version/company name 
		/// (-AssemblyVersionTo, -FileVersionTo, -PublisherTo parameters from command line)
		/// or false if configuration editor path should use _normal_ parameters (for example
		/// normal application version of Tortenor Studio is defined by command line parameters
		/// -AssemblyVersion, -FileVersion, -Publisher)
		/// </param>
		/// <returns>
		/// Path constructed from information provided by arguments of this method + configuration 
		/// of path variables defined in configuration file
		/// </returns>
		public string ConstructEditorPath(Configuration conf, WorkMode workMode, bool useRestoreParams)
		{
			string instDefaultPath = string.Empty;
			string editorSubPath = string.Empty;
						
			// Debranded and PreV400 share the pre-4.0 subpath but start from different
			// installation roots.
			switch (workMode)
			{
				case WorkMode.PreRebr:
					instDefaultPath = conf.PreRebrInstDefPath;
					editorSubPath = PreV400SubPath;
					break;
				case WorkMode.Debranded:
					instDefaultPath = conf.DebrandedInstDefPath;
					editorSubPath = PreV400SubPath;
					break;
				case WorkMode.PreV400:
					instDefaultPath = conf.BrandedInstDefPath;
					editorSubPath = PreV400SubPath;
					break;
				case WorkMode.PreV500:
					instDefaultPath = conf.BrandedInstDefPath;
					editorSubPath = PreV500SubPath;
					break;
				case WorkMode.Normal:
					instDefaultPath = conf.BrandedInstDefPath;
					editorSubPath = SubPath;
					break;
				default:
					// An unknown mode gives an empty root and subpath, so the result is an empty
					// string.
					instDefaultPath = string.Empty;
					editorSubPath = string.Empty;
					break;
			}

			// Only the root is expanded; placeholders in the subpath are left as they are.
			instDefaultPath = conf.ProcessPath(instDefaultPath, useRestoreParams, conf.Username);
			// Path.Combine returns the subpath by itself when it is rooted.
			return Path.Combine(instDefaultPath, editorSubPath);
		}
		
		/// <summary>
		/// Constructs configuration editor path according to parameters passed with command line 
		/// when program was run, configuration file and editor information from configuration file.
		/// Example of such path: "C:\Program Files\Zallanex Electric\FennoZa S&T\Tools\MACRODEF.exe"
		/// </summary>
		/// <remarks>
		/// Path constructed by this method serves for accessing _current_ editor exe/dll/... files
		/// as opposed to ConstructEditorPath() method where e.g. just variable JaldeMexMiCOMS1StudioPath
		/// can point to installation different than $ProgramFiles\JaldeMex\FennoZa_S&T
		/// </remarks>
		/// <param name="conf">
		/// Program configuration (details on configuration file)
		/// </param>
		/// <param name="workMode">
		/// Work mode: Specifies whether work is related with previous/current release/Tortenor Studio
		/// </param>
		/// <returns>
		/// Path constructed from information provided by arguments of this method + configuration 
		/// of path variables defined in configuration file
		/// </returns>
		public string ConstructEditorPathInActualInstallationFolder(Configuration conf, WorkMode workMode)
		{
			string editorSubPath = string.Empty;

			switch (workMode)
			{
				case WorkMode.PreRebr:
					editorSubPath = PreV400SubPath;
					break;
				case WorkMode.Debranded:
					editorSubPath = PreV400SubPath;
					break;
				case WorkMode.PreV400:
					editorSubPath = PreV400SubPath;
					break;
				case WorkMode.PreV500:
					editorSubPath = PreV500SubPath;
					break;
				case WorkMode.Normal:
					editorSubPath = SubPath;
					break;
				default:
					editorSubPath = string.Empty;
					break;
			}
			
			// get env. variable pointing to current Studio installation path
			const string envVar = "JaldeMexMiCOMS1StudioPath";
			// The environment variable takes precedence; the configured default is used only when
			// it is unset or empty.
			string studioPath = Environment.GetEnvironmentVariable(envVar);
			string mcInstallDefPath;
			
			if (string.IsNullOrEmpty(studioPath))
			{
				// take default installation path
				mcInstallDefPath = conf.ProcessPath(conf.BrandedInstDefPath, false, string.Empty);
				
				ProgramLog.Warn(string.Format("Tortenor Studio is probably not installed properly. " + 
				             "Environment variable '{0}' is not defined. For editor '{1}', " + 
				             "assuming Tortenor Studio installation directory is the default one: '{2}'.",
				             envVar, Name, mcInstallDefPath));
			}
			else
			{
				mcInstallDefPath = studioPath;
			}
			
			return Path.Combine(mcInstallDefPath, editorSubPath);
		}
	}
}
