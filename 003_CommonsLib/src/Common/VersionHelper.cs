namespace CommonsLib.Common
{
  using System.Reflection;
  using System.Diagnostics;

  public class VersionHelper
  {
    /// <summary>
    /// Gets the current file version found in the AssemblyInfo file.
    /// </summary>
    public static string GetCurrentFileVersion()
    {
      // The entry assembly is null under an unmanaged host, and reading Location then throws.
      Assembly asm_entry = Assembly.GetEntryAssembly();
      FileVersionInfo fvi = FileVersionInfo.GetVersionInfo( asm_entry.Location );
      return fvi.FileVersion;
    }
  }

}
