/*
 * Loads the device settings used for IEC 103 readout and supports cyclic reading of single
 * settings. Read builds an AIec103File, either from a template file on disk or as a default made
 * from Type, Model and Language. It then flattens the visible settings of that file into
 * m_pPossibleSettingsCollection and calls the base Read. m_bSettingFileReady records whether a
 * template loaded, and the cyclic methods return -1 until it is set. The template file is closed
 * before each new load and on disposal.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver;

namespace Studio.Data.Driver.File.Iec103
{
  /// <summary> Wrapper tridy AIec103 </summary>
  public class AIec103ReadoutFile : AFileReadout
  {
    /// <summary> Konstruktor </summary>
    public AIec103ReadoutFile()
    {
      // If an assignment throws, the finally block disposes the base, so a half-built object does
      // not keep its base resources.
      bool bInitialized = false;
      try
      {
        m_bSettingFileReady = false;

        bInitialized = true;
      }
      finally 
      {
        if (bInitialized == false)
          base.Dispose(true);
      }
    }

    private void ReleaseResources()
    {
      CloseTemplateFile();
    }

    #region AStdSetting overrides
    
    /// <summary> Nacti soubor s templatem.
    /// <returns>0 - uspech, <> 0 - chyba.</returns></summary>
    public override int Read()
    {
      // The ready flag is cleared first, so any failure below leaves the cyclic calls returning
      // -1. If Type, Model or Language is missing, the method returns -1 before the old template
      // is closed, so the previous m_pFile stays assigned but unusable.
      m_bSettingFileReady = false;
      if (string.IsNullOrEmpty(Type) || string.IsNullOrEmpty(Model) || string.IsNullOrEmpty(Language))
      {
        return -1;
      }

      int iRetVal;
      // A template file is used only when the path is non-empty and the file exists. File.Exists
      // returns false for null. In every other case the default template is built, so a wrong path
      // silently falls back to the default.
      bool bTemplatePath = !string.IsNullOrEmpty(this.TemplatePath);
      bool bTemplateFileExist = System.IO.File.Exists(TemplatePath);

      // Close file and create new one
      CloseTemplateFile();

      if (bTemplatePath && bTemplateFileExist)
      {
        iRetVal = ReadTemplateFile();
      }
      else
      { // bIsDefaultTemplate
        iRetVal = ReadDefaultTemplate();
      }

      // A nonzero code from either loader is passed back unchanged, for example -1 from a failed
      // default create or the code from AIec103File.Read.
      if (0 != iRetVal)
      {
        return iRetVal;
      }

      return ReadReadoutFile();
    }

    /// <summary> Muze se startovat cyklicke ctni.</summary>
    /// <returns> 0 - ok, <>0 - chyba.</returns>
    public override int CyclicReadoutStart()
    {
      if (false == m_bSettingFileReady)
      {
        return -1;
      }

      return (int)m_pFile.StartTransmision();
    }

    /// <summary> Zastav cyklicke ctni.</summary>
    /// <returns> 0 - ok, <>0 - chyba.</returns>
    public override int CyclicReadoutStop()
    {
      if (false == m_bSettingFileReady)
      {
        return -1;
      }

      return (int)m_pFile.StopTransmision();
    }

    /// <summary> Vykonej jednu iterace cyklickeho cteni z rozvadece.</summary>
    /// <param name="setting">Parametr nastaveni, ktere bude nove precteno.</param>
    /// <returns>
    /// Pokud vraci <0 chyba, 0 - hodnota se nezmenila, 1 parametr se zmenil.
    /// U promenych s vyctem se vraci nazev nove nastavene hodnoty.
    /// </returns>
    public override int CyclicReadoutStep(Studio.Data.Driver.ISetting setting)
    {
      int iRetVal = 0;
      if (false == m_bSettingFileReady)
      {
        return -1;
      }

      // The method returns only 0 (read succeeded) or -1. The setting is cast with as, so an
      // object that is not an ASettingElement reaches ReadoutSetting as null.
      return (AIec103File.Error.OK == m_pFile.ReadoutSetting(setting as ASettingElement)) ? iRetVal : -1;
    }
    
    /// <summary> Vlastni cyklicke cteni ze zarizeni. 
    /// Jedna iterace prave jedne smycky. Iterace se zacina s metode.
    /// Smycka je ukoncelna pres maximalni pocet iteraci (nebo
    /// v private metode - jak je to s timeovanim?</summary>
    /// <returns>Pocet vykonanych iteraci.</returns>
    protected override int CyclicReadoutIterationAtOnce()
    {
      return 0;
    }

    /// <summary> Uvolneni dat.</summary>
    public override void ReleaseDescriptor()
    {
    }

    /// <summary> Test zda je soubor otevren, tj. zda je mozne provadet nad nim akce</summary>
    /// <returns> Vrati true pokud je soubor otevren</returns>
    [return: MarshalAs(UnmanagedType.U1)]
    public override bool IsOpened()
    {
      // The field is read once into a local, so the null check and the IsOpened call use the same
      // object.
      AIec103File file = m_pFile;
      return (null != file) && file.IsOpened() ? true : false;
    }

    /// <summary> Path to template file.</summary>
    public string TemplatePath
    {
      set
      {
        m_sTemplatePath = value;
      }
      get
      {
        return m_sTemplatePath;
      }
    }

    #endregion

    protected int ReadReadoutFile()
    {
      if (false == m_bSettingFileReady)
      {
        return -1;
      }

      // The possible-settings list is rebuilt from the newly loaded template before base.Read
      // runs.
      GeneratePosibleSettingsCollection();

      return base.Read();
    }

    protected void GeneratePosibleSettingsCollection()
    {
      int iCount;

      // The list is cleared first, so repeated reads do not pile up entries. At top level an
      // invisible element is skipped together with all its children. A visible group is walked
      // recursively and a visible setting is added. Elements that are neither a group nor a
      // setting are ignored.
      m_pPossibleSettingsCollection.Clear();
      ISettingElement pChild;
      iCount = m_pFile.SettingsCollection.Count;
      for (int i = 0; i < iCount; i++)
      {
        pChild = m_pFile.SettingsCollection.GetChild(i);
        if ((null != pChild) && (true == pChild.Visible))
        {
          ASettingsGroup pChildNode = pChild as ASettingsGroup;
          if (null != pChildNode)
          {
            GeneratePosibleSettingsCollectionFromGroup(pChildNode);
          }
          else
          {
            ISetting pChildStdSetting = pChild as ISetting;
            if (null != pChildStdSetting)
            {
              if (pChildStdSetting.Visible)
              {
                m_pPossibleSettingsCollection.Add(pChildStdSetting);
              }
            }
          }
        }
      }
    }

    protected void GeneratePosibleSettingsCollectionFromGroup(ASettingsGroup group)
    {
      int iCount;

      iCount = group.Count;
      // Inside a group, the Visible flag of nested groups is not checked; only leaf settings are
      // filtered. For example, a visible top group that holds a hidden subgroup with a visible
      // setting still contributes that setting.
      for (int iChild = 0; iChild < iCount; iChild++)
      {
        ISettingElement pChild = group.GetChild(iChild);
        if (null != pChild)
        {
          ASettingsGroup pChildNode = pChild as ASettingsGroup;
          if (null != pChildNode)
          {
            GeneratePosibleSettingsCollectionFromGroup(pChildNode);
          }
          else
          {
            ISetting pChildStdSetting = pChild as ISetting;
            if (null != pChildStdSetting)
            {
              if (pChildStdSetting.Visible)
              {
                m_pPossibleSettingsCollection.Add(pChildStdSetting);
              }
            }
          }
        }
      }
    }

    private void CloseTemplateFile()
    {
      // The descriptor is released before disposal, and the field is cleared so that a later Read
      // or Dispose does not close the same file twice.
      if (null != m_pFile)
      {
        m_pFile.ReleaseDescriptor();
        ((IDisposable)m_pFile)?.Dispose();
        m_pFile = null;
      }
    }
    
    private int ReadDefaultTemplate()
    {
      // The new file is stored in m_pFile before Create runs. After any failure below it stays
      // assigned while the ready flag stays false.
      AIec103File file = m_pFile = new AIec103File();
      if (null != file)
      {
        file.Type = Type;
        file.Model = Model;
        file.Language = Language;
        Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadDefaultTemplate(): " + "pFile is not opened. Tring create a new one...");
        // Three steps must succeed in this order: Create, the opened check, then CreateStructure.
        // Any failure returns -1.
        if (0 != file.Create())
        {
          Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadDefaultTemplate(): " + "pFile->Create() failed.");
          Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadDefaultTemplate(): " + "Type: " + file.Type +
                  "; Model: " + file.Model +
                  "; Lang: " + file.Language);
          return -1;
        }

        Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadDefaultTemplate(): " + "Creating a new file success.");

        if (false == file.IsOpened())
        {
          Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadDefaultTemplate(): " + "The pFile should be opened but is not!!!!");
          return -1;
        }

        if (0 != file.CreateStructure())
        {
          Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadDefaultTemplate(): " + "pFile->CreateStructure() failed.");
          Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadDefaultTemplate(): " + "Type: " + file.Type +
                  "; Model: " + file.Model +
                  "; Lang: " + file.Language);
          return -1;
        }
        Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadDefaultTemplate(): " + "Creating settings structure success.");
      }

      m_bSettingFileReady = true;

      return 0;
    }

    private int ReadTemplateFile()
    {
      // m_pFile is replaced before the path check, so even the -2 return leaves a fresh, unread
      // file assigned.
      m_pFile = new AIec103File();
      if (string.IsNullOrEmpty(TemplatePath))
      {
        Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadTemplateFile(): " + "AIec103ReadoutFile::ReadTemplateFile fail. TemplatePath is null.");
        return -2;
      }
      m_pFile.FilePath = System.IO.Path.GetDirectoryName(TemplatePath);
      m_pFile.FileName = System.IO.Path.GetFileName(TemplatePath);

      int iRetVal;
      // A nonzero code from AIec103File.Read is returned as is, and the ready flag stays false.
      if (0 != (iRetVal = m_pFile.Read()))
      {
        Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadTemplateFile(): " + "m_pFile->Read() fail: " + iRetVal);
        Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103ReadoutFile::ReadTemplateFile(): " + "Template path: " + TemplatePath);
        return iRetVal;
      }

      m_bSettingFileReady = true;
      return 0;
    }

    [HandleProcessCorruptedStateExceptions]
    protected override void Dispose([MarshalAs(UnmanagedType.U1)]bool A_0)
    {
      if (A_0 != false)
      {
        try
        {
          ReleaseResources();
        }
        finally
        {
          base.Dispose(true);
        }
      }
      else
        base.Dispose(false);
    }

    private bool m_bSettingFileReady;
    private AIec103File m_pFile;
    private string m_sTemplatePath;
  }
}
