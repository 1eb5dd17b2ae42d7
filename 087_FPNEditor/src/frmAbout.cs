/*
 * Shows an About dialog that fades in and lists the DLLs found under the application's startup
 * folder. On Load the form is made fully transparent and the labels are filled with the product
 * name, the assembly version and the product version, and then the component list is filled. Shown
 * starts the timer, whose ticks raise the opacity until the form is opaque. EnumerateDlls reads a
 * managed DLL's assembly attributes and falls back to file version info when the image is not a
 * managed assembly.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace FPN_Editor
{
	public sealed partial class frmAbout : Form
	{
		public frmAbout()
		{
			InitializeComponent();
			// Renames the button from the designer's "_cmdOK"; the Click handler was already
			// attached in InitializeComponent.
			cmdOK.Name = "cmdOK";
		}
		
		private void AboutForm_Load(object sender, EventArgs e)
		{
			// Starts invisible so that ShowTimer_Tick can fade the form in once it is shown.
			Opacity = 0.0;
			var executingAssembly = Assembly.GetExecutingAssembly();
			System.Diagnostics.FileVersionInfo versionInfo =
				System.Diagnostics.FileVersionInfo.GetVersionInfo(executingAssembly.Location);
			lblAppName.Text = versionInfo.ProductName;
			if (Environment.Is64BitProcess)
			{
				lblAppName.Text += " (x64)";
			}
			
			var appVersion = executingAssembly.GetName().Version.ToString();
			lblAppVersion.Text = appVersion.Remove(appVersion.LastIndexOf("."));
			lblBuildVersion.Text = versionInfo.ProductVersion;
			EnumerateDlls();
			// A width of -2 makes the last column fill the list's remaining width.
			componentsList.Columns[componentsList.Columns.Count - 1].Width = -2;
		}
		
		private void frmAbout_Shown(object sender, EventArgs e)
		{
			ShowTimer.Enabled = true;
		}
		
		private void OKButton_Click(object sender, EventArgs e)
		{
			Close();
		}
		
		private void ShowTimer_Tick(object sender, EventArgs e)
		{
			// At 0.1 per 30 ms tick, full opacity takes about ten ticks, roughly 300 ms.
			Opacity += 0.1;
			if (Opacity >= 1.0)
			{
				ShowTimer.Enabled = false;
			}
		}

		private class LibDetails
		{
			public string Title = string.Empty;
			public string Version = string.Empty;
			public string BuildNumber = string.Empty;
			public string Description = string.Empty;
			public string Company = string.Empty;
			public string Copyright = string.Empty;
		}
		
		private void EnumerateDlls()
		{
			foreach (string dll in Directory.GetFiles(Application.StartupPath, "*.dll", SearchOption.AllDirectories))
			{
				var path = dll.ToLowerInvariant();

				var details = new LibDetails();

				try
				{
					var libraryAssembly = Assembly.LoadFrom(path);
					// A DLL that lacks any of these attributes throws when indexed at [0], which
					// sends it to the catch and drops its row.
					details.Title = (libraryAssembly.GetCustomAttributes(typeof(AssemblyTitleAttribute), false)[0] as AssemblyTitleAttribute).Title;
					details.Company = (libraryAssembly.GetCustomAttributes(typeof(AssemblyCompanyAttribute), false)[0] as AssemblyCompanyAttribute).Company;
					details.Copyright = (libraryAssembly.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false)[0] as AssemblyCopyrightAttribute).Copyright;
					details.Description = (libraryAssembly.GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false)[0] as AssemblyDescriptionAttribute).Description;
					details.BuildNumber = (libraryAssembly.GetCustomAttributes(typeof(AssemblyFileVersionAttribute), false)[0] as AssemblyFileVersionAttribute).Version;

					var fullName = libraryAssembly.FullName.Split(',');
					if (fullName.Length > 0)
					{
						details.Version = fullName[1].Replace("=", ": ");
					}

					if (details.Version.Split('.').Length > 3)
					{
						// With four dotted parts the last is removed, and the next step leaves "
						// 1.2.3", which is trimmed when it is shown.
						details.Version = details.Version.Remove(details.Version.LastIndexOf("."));
					}

					details.Version = details.Version.Replace("Version:", "");
				}
				catch (Exception ex)
				{
					if (ex is BadImageFormatException)
					{
						// A native DLL raises BadImageFormatException, so its details come from
						// the file's version resource instead.
						System.Diagnostics.FileVersionInfo assemb = System.Diagnostics.FileVersionInfo.GetVersionInfo(path);
						details.Title = assemb.ProductName;
						details.Company = string.Empty;
						details.Copyright = assemb.LegalCopyright;
						details.Description = assemb.FileDescription;
						details.Version = assemb.ProductVersion ?? string.Empty;
					}
					else
					{
						// A null value makes the finally block skip this file.
						details = null;
					}
				}
				finally
				{
					if (details != null)
					{
						var row = new ListViewItem(details.Title);
						row.SubItems.Add(details.Version.Trim());
						componentsList.Items.Add(row);
					}
				}
			}
		}

		private void _cmdOK_MouseEnter(object sender, EventArgs e)
		{
			var button = sender as Button;
			
			// A disabled button keeps its current background image.
			if (button == null || !button.Enabled)
				return;

			button.BackgroundImage = Properties.Resources.greenButtonBackgroundHover;			
		}

		private void _cmdOK_MouseLeave(object sender, EventArgs e)
		{
			var button = sender as Button;
			
			if (button == null || !button.Enabled)
				return;
			
			button.BackgroundImage = Properties.Resources.greenButtonBackground;			
		}
	}
}
