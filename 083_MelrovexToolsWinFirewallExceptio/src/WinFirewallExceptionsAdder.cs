/*
 * A console tool that adds or removes a Windows Firewall exception for one program, with the
 * command line as its only input. Main opens an optional log file from the first argument and
 * calls Run. Run checks the arguments and either authorizes the program in the current firewall
 * profile or removes it from that profile. Firewall objects come from GetInstance, which looks up
 * an interop class by GUID and creates it. Every message goes through Log, which writes to the
 * console and, when the log is open, also to the file. CloseLogger runs last.
 */
using System;
using System.IO;
using NetFwTypeLib;

namespace Melrovex.Tools.WinFirewallExceptionsAdder
{
	public class WinFirewallExceptionsAdder
	{
		/// <summary>
		/// Null when no log path was given or the file could not be opened; Log then writes only to
		/// the console.
		/// </summary>
		private StreamWriter logWriter;

		public static void Main(string[] args)
		{
			var program = new WinFirewallExceptionsAdder();

			// init logging
			if (args.Length > 0)
			{
				// The log opens whenever any argument exists, even if Run later prints help, so
				// argument errors still reach the file.
				program.InitLogger(args[0]);
			}

			// Exceptions that escape Run are logged here rather than ending the process, so
			// CloseLogger below always runs.
			try
			{
				// run program
				program.Run(args);
			}
			catch (Exception e)
			{
				program.Log(string.Format("An exception occured (exeption message: {0}, stacktrace: {1}.",e.Message, e.StackTrace));
			}

			// close logging
			program.CloseLogger();
		}

		/// <summary>
		/// Returns null both for an unrecognized name, which is not logged, and for a failed
		/// creation, which is logged in the catch.
		/// </summary>
		private object GetInstance(string typeName)
		{
			object instance = null;

			try
			{
				switch (typeName)
				{
					case "INetFwMgr":
						instance = Activator.CreateInstance(GetTypeFromCLSID(new Guid("{304CE942-6E39-40D8-943A-B913C40C9CD4}")));
						break;
					case "INetAuthApp":
						instance = Activator.CreateInstance(GetTypeFromCLSID(new Guid("{EC9846B3-2762-4A6B-A214-6ACB603462D2}")));
						break;
					case "INetOpenPort":
						instance = Activator.CreateInstance(GetTypeFromCLSID(new Guid("{0CA545C6-37AD-4A6C-BF92-9F7610067EF5}")));
						break;
				}
			}
			catch (Exception e)
			{
				Log(string.Format("An exception occured when instance of COM object was being created (exeption message: {0}, stacktrace: {1}, com type name {2}.", e.Message, e.StackTrace, typeName));
			}

			return instance;
		}

		/// <summary>
		/// There is no COM here: the class of the NetFwTypeLib interop that carries the CLSID is
		/// created.
		/// </summary>
		private static Type GetTypeFromCLSID(Guid clsid)
		{
			// Searches the interop assembly that defines INetFwMgr for a class whose GUID equals
			// the one given. Returns null when nothing matches, and Activator.CreateInstance then
			// throws, which GetInstance catches.
			return Array.Find(typeof(INetFwMgr).Assembly.GetTypes(), t => t.IsClass && t.GUID == clsid);
		}

		/// <summary>
		/// The usage shows the log path as the first argument and the action as the second,
		/// matching the indexes Run reads.
		/// </summary>
		private static void PrintHelp()
		{
			Console.Out.WriteLine("FennoZa S1 Studio Windows Firewall Exceptions Adder Tool");
			Console.Out.WriteLine("All rights reserved.");
			Console.Out.WriteLine("\nUsage:");
			Console.Out.WriteLine("WinFirewallExceptionsAdder.exe logPath action appPath [app name]");
			Console.Out.WriteLine("\nExamples:");
			Console.Out.WriteLine("WinFirewallExceptionsAdder.exe \"C:\\log.txt\" add \"C:\\Studio.exe\" \"FennoZa S1 Studio\"");
			Console.Out.WriteLine("WinFirewallExceptionsAdder.exe \"C:\\log.txt\" remove \"C:\\Studio.exe\"");
		}

		private void Run(string[] args)
		{
			// Allows 3 or 4 arguments, with exactly 4 for "add" and exactly 3 for "remove". Any
			// other action with 3 or 4 arguments gets past this check and is rejected further
			// down.
			if (args == null || args.Length < 3 || args.Length > 4 || (args[1].Equals("add", StringComparison.InvariantCultureIgnoreCase) && args.Length != 4) ||
				(args[1].Equals("remove", StringComparison.InvariantCultureIgnoreCase) && args.Length != 3))
			{
				PrintHelp();
				return;
			}

			var add = false;
			var action = args[1];
			var exePath = args[2];
			var appName = string.Empty;

			// check path validity
			if (!File.Exists(exePath))
			{
				Log(String.Format("Error: Specified path is invalid (path: {0}).", exePath));
				return;
			}

			// check action
			if (!action.Equals("add", StringComparison.InvariantCultureIgnoreCase) && !action.Equals("remove", StringComparison.InvariantCultureIgnoreCase))
			{
				Log("Error: First parameter should be 'add' or 'remove'.");
				return;
			}

			// check name
			if (action.Equals("add", StringComparison.InvariantCultureIgnoreCase))
			{
				add = true;
				// args[3] is present here because the first check demands four arguments for
				// "add".
				appName = args[3];
			}

			if (add)
			{
				// authorize program to firewall exceptions
				if (AuthorizeProgram(appName, exePath, NET_FW_SCOPE_.NET_FW_SCOPE_ALL, NET_FW_IP_VERSION_.NET_FW_IP_VERSION_ANY))
				{
					Log(string.Format("Info: Windows Firewall exception succesfully created for {0}.", appName));
				}
				else
				{
					Log(string.Format("Error: Unable to create Windows Firewall exception for the application {0} (Path: {1}).", appName, exePath));
				}
			}
			else
			{
				// unauthorize program - remove from firewall exceptions
				if (UnauthorizeProgram(exePath))
				{
					Log(string.Format("Info: Windows Firewall exception succesfully removed for path: {0}.", exePath));
				}
				else
				{
					Log(string.Format("Error: Unable to remove Windows Firewall exception for the path: {0}).", exePath));
				}
			}
		}

		private bool AuthorizeProgram(string title, string path, NET_FW_SCOPE_ scope, NET_FW_IP_VERSION_ ipver)
		{
			// The application entry is filled in before the manager is created, and it is only
			// added to the firewall when both objects exist.
			var authorizedApplication = GetInstance("INetAuthApp") as INetFwAuthorizedApplication;
			if (authorizedApplication == null)
			{
				Log("Error: Unable to create instance of INetFwAuthorizedApplication.");
				return false;
			}

			authorizedApplication.Name = title;
			authorizedApplication.ProcessImageFileName = path;
			authorizedApplication.Scope = scope;
			authorizedApplication.IpVersion = ipver;
			authorizedApplication.Enabled = true;

			var firewallMgr = GetInstance("INetFwMgr") as INetFwMgr;
			if (firewallMgr == null)
			{
				Log("Error: Unable to create instance of INetFwMgr.");
				return false;
			}

			try
			{
				// add authorized application to collection of authorized application - make exception to windows firewall
				firewallMgr.LocalPolicy.CurrentProfile.AuthorizedApplications.Add(authorizedApplication);
			}
			catch (Exception e)
			{
				Log(string.Format("Error: An exception occured while adding instance of INetFwAuthorizedApplication to the list authorized applications (Exception message: {0}, stacktrace: {1}).", e.Message, e.StackTrace));
				return false;
			}

			return true;
		}

		private bool UnauthorizeProgram(string path)
		{
			var firewallMgr = GetInstance("INetFwMgr") as INetFwMgr;
			try
			{
				// remove application from collection of authorized applications - delete exception from windows firewall
				firewallMgr.LocalPolicy.CurrentProfile.AuthorizedApplications.Remove(path);
			}
			catch (Exception e)
			{
				Log(string.Format("Error: An exception occured while removing application from the list of authorized applications (Exception message: {0}, stacktrace: {1}, application path: {2}).", e.Message, e.StackTrace, path));
				return false;
			}

			return true;
		}

		private void InitLogger(string path)
		{
			try
			{
				// creates log directory if it doesn't exist
				if (!Directory.Exists(Path.GetDirectoryName(path)))
				{
					Directory.CreateDirectory(Path.GetDirectoryName(path));
				}

				// Append mode keeps entries from earlier runs in the same file.
				logWriter = new StreamWriter(path, true);
			}
			catch (Exception e)
			{
				logWriter = null;
				Console.Out.WriteLine(string.Format("Warning: Unable to initialize program log (exception message {0}, stacktrace: {1}, log path: {2}.", e.Message, e.StackTrace, path));
			}
			
		}

		private void CloseLogger()
		{
			if (logWriter == null)
			{
				return;
			}

			try
			{
				logWriter.Close();
			}
			catch (Exception e)
			{
				// Clearing the writer first makes the Log call below write to the console only,
				// instead of to the writer that just failed.
				logWriter = null;
				Log(string.Format("Unable to close program log (exception message: {0}, stacktrace: {1}.", e.Message, e.StackTrace));
			}
		}

		private void Log(string text)
		{
			if (logWriter != null)
			{
				// Each file line is a local timestamp, formatted in the current culture, then a
				// tab and the message.
				logWriter.WriteLine("{0}\t {1}", DateTime.Now.ToString(), text);
			}

			Console.Out.WriteLine(text);
		}
	}
}
