/*
 * Scans one ISaGRAF resource folder and records the paths of its generated files by matching
 * file-name fragments. It then answers whether they form a complete, compiled resource.
 * ReadResource fills the properties at construction, and RebuildConfig repeats the scan.
 * ExtractAndCombine writes download files under order-code names: it copies the Conf and
 * SymbolsTarget files and joins the POU .xtc files into one file in DwlOrder order.
 */
using VelraBex.Common.Common.Extensions;
using VelraBex.Common.Common.Utils;
using System;
using System.IO;
using System.Linq;

namespace DataModel.ISaGRAF.Models
{
  public class ISaGRAFResource : IISaGRAFStructure
  {
    /// <summary>
    /// Number substituted into order-code templates; with the default 1, "ISPxxx03" becomes
    /// "ISP00103".
    /// </summary>
    public uint ResourceNumber = 1;

    public ISaGRAFResource(string resourcePath)
    {
      ResourcePath = resourcePath;
      // The trailing separator is trimmed first, so "...\Res1\" still gives "Res1" rather than an
      // empty name.
      ResourceName = Path.GetFileName(resourcePath.TrimEnd(Path.DirectorySeparatorChar));
      ReadResource();
    }

    public string ResourcePath { get; }
    public string ResourceName { get; }

    public string Compile { get; private set; }
    public string DwlOrder { get; private set; }
    public ISaGRAFPou[] PouFiles { get; private set; }
    public string Conf { get; private set; }
    public string SymbolsTarget { get; private set; }
    public string Isaxml { get; private set; }

    public bool IsValid
    {
      get
      {
        if (!string.IsNullOrEmpty(ResourcePath) && Directory.Exists(ResourcePath))
        {
          // ReadResource never assigns an empty array, so either no POU files were found or every
          // recorded .xtc file must still exist.
          if (PouFiles == null || (PouFiles != null && PouFiles.Length > 0 &&
                                   (PouFiles.Select(x => x.XtcFile).All(File.Exists))))
          {
            if (!string.IsNullOrEmpty(Conf) && File.Exists(Conf) && !string.IsNullOrEmpty(SymbolsTarget) && File.Exists(SymbolsTarget)
                && !string.IsNullOrEmpty(DwlOrder) && File.Exists(DwlOrder))
            {
              // Only after all files are present is the final verdict delegated to
              // ISaGRAFSolution.GetProjectCompilationResult on the Compile file.
              return ISaGRAFSolution.GetProjectCompilationResult(Compile);
            }
          }
        }
        return false;
      }
    }



    public bool IsaXMLAvailable
    {
      get
      {

        if (!string.IsNullOrEmpty(Isaxml) && File.Exists(Isaxml))
        {
          // With POUs present, every one of them needs an existing .isaxml file as well as the
          // resource's own .isaxml.
          return PouFiles == null || (PouFiles != null && PouFiles.Length > 0
                                                       && PouFiles.All(pou =>
                                                         ((!string.IsNullOrEmpty(pou.IsaxmlFile) &&
                                                           File.Exists(pou.IsaxmlFile)))));
        }

        return false;
      }
    }

    public bool IsCompiled => !string.IsNullOrEmpty(Compile) && File.Exists(Compile);

    #region Private Methods

    /// <summary>
    /// Fields are only assigned when a match is found, so a path found by an earlier scan is kept
    /// even if a later scan no longer sees it. Matching uses Contains on the full path,
    /// case-sensitive.
    /// </summary>
    private void ReadResource()
    {
      if (string.IsNullOrEmpty(ResourcePath))
      {
        return;
      }

      var filesInDirectory = Directory.GetFiles(ResourcePath);
      var pousFiles = filesInDirectory.Where(x => x.Contains("_Pou_") && x.Contains(".xtc")).ToArray();
      var conf = filesInDirectory.FirstOrDefault(x => x.Contains("_Conf.xtc"));
      var symbolsTarget = filesInDirectory.FirstOrDefault(x => x.Contains("_SymbolsTarget.xtc"));
      var dwlOrder = filesInDirectory.FirstOrDefault(x => x.Contains("DwlOrder.txt"));
      var compile = filesInDirectory.FirstOrDefault(x => x.Contains("Compile.ics"));

      ReadIsaxml(filesInDirectory);

      if (pousFiles.Length > 0)
      {
        var listPous = new System.Collections.Generic.List<ISaGRAFPou>();
        for (int i = 0; i < pousFiles.Length; i++)
        {
          var pou = pousFiles[i];
          var fileName = Path.GetFileName(pou);
          // For "Res1_Pou_main.xtc" the name starts five characters after "_Pou_" and ends at the
          // last dot, giving "main" before UppercaseFirst.
          var startPouName = fileName.IndexOf("_Pou_", StringComparison.OrdinalIgnoreCase) + 5;
          var pouName = fileName.Substring(startPouName, fileName.LastIndexOf('.') - startPouName).UppercaseFirst();
          var isaXmlPouFile = filesInDirectory.FirstOrDefault(x => x.Contains(pouName + ".isaxml"));
          listPous.Add(new ISaGRAFPou(pou, isaXmlPouFile, pouName));
        }

        // POUs keep the order returned by Directory.GetFiles.
        PouFiles = listPous.ToArray();
      }

      if (!string.IsNullOrEmpty(conf))
      {
        Conf = conf;
      }

      if (!string.IsNullOrEmpty(symbolsTarget))
      {
        SymbolsTarget = symbolsTarget;
      }

      if (!string.IsNullOrEmpty(dwlOrder))
      {
        DwlOrder = dwlOrder;
      }

      if (!string.IsNullOrEmpty(compile))
      {
        Compile = compile;
      }
    }

    /// <summary>
    /// Keeps any earlier Isaxml when none matches "&lt;ResourceName&gt;.isaxml"; the result says
    /// whether the recorded file exists.
    /// </summary>
    public bool ReadIsaxml(string[] configFiles)
    {
      var isaxml = configFiles.FirstOrDefault(x => x.Contains(ResourceName + ".isaxml"));
      if (!string.IsNullOrEmpty(isaxml))
      {
        Isaxml = isaxml;
      }
      return (!string.IsNullOrEmpty(Isaxml) && File.Exists(Isaxml));
    }

    /// <summary>
    /// The POU name is the file name up to its first dot, compared with POU names ignoring case;
    /// the resource's own Isaxml is skipped, and nothing happens while PouFiles is null.
    /// </summary>
    internal void ReadPouFiles(System.Collections.Generic.IEnumerable<string> resourceFiles)
    {
      foreach (var file in resourceFiles.Where(x => x != Isaxml))
      {
        var fileNameString = Path.GetFileName(file);
        string pouName = fileNameString.Substring(0, fileNameString.IndexOf('.'));
        var pouFile = PouFiles?.FirstOrDefault(x => x.Name.ToLowerInvariant() == pouName.ToLowerInvariant());
        if (pouFile != null)
        {
          if (file.Contains(".isaxml"))
          {
            pouFile.IsaxmlFile = file;
          }
          else if (file.Contains(".annex"))
          {
            pouFile.AnnexFile = file;
          }
        }
      }
    }

    #endregion

    /// <summary>
    /// Apply the same renaming convention ISaGRAF does when showing files in a file explorer.
    /// </summary>
    /// <param name="template"></param>
    /// <returns></returns>
    public string FormatOrderCodeName(string template)
    {
      return template.Replace("xxx", ResourceNumber.ToString("D3"));
    }

    public bool RebuildConfig()
    {
      ReadResource();
      return IsValid;
    }

    /// <summary>
    /// Returns the destination folder it was given; sources that do not exist are skipped without
    /// error.
    /// </summary>
    public string ExtractAndCombine(string destinationFolder)
    {
      //ISP003
      var confFilePath = Path.Combine(destinationFolder, FormatOrderCodeName("ISPxxx03"));
      if (File.Exists(Conf))
      {
        File.Copy(Conf, confFilePath, true);
      }

      //IDS001
      var symbolsTargetPath = Path.Combine(destinationFolder, FormatOrderCodeName("IDSxxx01"));
      if (File.Exists(SymbolsTarget))
      {
        File.Copy(SymbolsTarget, symbolsTargetPath, true);
      }

      //ISP001
      var mainSeqFilePath = Path.Combine(destinationFolder, FormatOrderCodeName("ISPxxx01"));
      // The old file is deleted first because File.OpenWrite does not truncate, so leftover bytes
      // from a longer earlier file would remain at the end.
      if (File.Exists(mainSeqFilePath))
      {
        File.Delete(mainSeqFilePath);
      }

      if (File.Exists(DwlOrder))
      {
        using (var destination = File.OpenWrite(mainSeqFilePath))
        {
          foreach (var pouName in File.ReadLines(DwlOrder))
          {
            // Each DwlOrder line names a POU: an exact name match, ignoring case, wins. Otherwise
            // the first POU whose .xtc path contains the line is used, and First throws out of
            // this method if none does.
            var sourcePath = (PouFiles?.FirstOrDefault(x => string.Equals(x.Name, pouName, StringComparison.OrdinalIgnoreCase))
                              ?? PouFiles?.First(x => x.XtcFile.Contains(pouName)))?.XtcFile;
            if (File.Exists(sourcePath))
            {
              using (Stream source = FileHelper.SafeOpenRead(sourcePath))
              {
                source.CopyTo(destination);
              }
            }
          }
        }
      }


      return destinationFolder;
    }

  }
}
