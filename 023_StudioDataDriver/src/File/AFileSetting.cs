/*
 * Base for settings files. It holds the root settings group, numbers its elements and declares the
 * operations a concrete file type supplies. The virtual operations here report nothing done (-1,
 * false or null) until overridden, except AllowOperationWithoutModel, which is true. Dispose
 * disposes the settings tree before the base class.
 */
using Studio.Data.Model.Configuration;
using System;
using System.Diagnostics;
using System.Runtime.ExceptionServices;

namespace Studio.Data.Driver.File;


#nullable disable
public abstract class AFileSetting : AFileTyped
{
  protected ASettingsGroup m_pSettings;

  protected AFileSetting()
  {
    bool flag = false;
    try
    {
      this.m_iCancel = 0;
      this.m_pSettings = (ASettingsGroup) null;
      flag = true;
    }
    finally
    {
      if (!flag)
        base.Dispose(true);
    }
  }

  /// <summary>
  /// Numbers elements depth-first in visiting order, continuing from settingId. Starting at 0, a
  /// group holding child group A (with two children) and then B gives A=1, A's children 2 and 3,
  /// and B=4. A null parent leaves settingId unchanged.
  /// </summary>
  public void GenerateIdForStructure(ASettingsGroup parent, ref int settingId)
  {
    bool isGroup = true;
    if (parent == null)
      return;
    for (int idx = 0; idx < parent.Count; ++idx)
    {
      ++settingId;
      ISettingElement child = parent.GetChild(idx);
      (child as ASettingElement).GenericId = settingId;
      // The walk only descends into children that report IsGroup and are ASettingsGroup objects;
      // any other group is just logged.
      if (child.IsGroup == isGroup)
      {
        if (!(child is ASettingsGroup childGroup))
          Debug.WriteLine("Studio::Data::Driver::File::AFileSetting::GenerateIdForStructure(): " + "A group is not a ASettingsGroup");
        else
          this.GenerateIdForStructure(childGroup, ref settingId);
      }
    }
  }

  public abstract int DownloadFast();

  private void DisposeSettings()
  {
    // The tree is disposed first and the field is cleared afterwards, so SettingsCollection then
    // returns null.
    ASettingsGroup pSettings = this.m_pSettings;
    if (pSettings == null)
      return;
    ((IDisposable) pSettings).Dispose();
    this.m_pSettings = (ASettingsGroup) null;
  }

  public virtual ISettingsCollection SettingsCollection => (ISettingsCollection) this.m_pSettings;

  public abstract string UserHeaderDescription { get; set; }

  public virtual bool AllowSettingsSend(ASettingElement[] elements) => false;

  public virtual bool AllowSettingsExtract(ASettingElement[] elements) => false;

  public virtual bool AllowSaveInPrintFileSingleSetting => false;

  public virtual bool AllowOperationWithoutModel => true;

  public virtual int CheckDataModelCompatibility(
    DataDevice parent,
    string dataModelPath,
    ref string msg,
    ref bool isCompatible)
  {
    // The default reports a compatible data model with an empty message, yet still returns -1.
    msg = string.Empty;
    isCompatible = true;
    return -1;
  }

  public abstract int Create();

  public virtual int ExtractSettingsBlock(ASettingElement[] elements) => -1;

  public virtual string GetLastError() => (string) null;

  public virtual int SendSettingsBlock(ASettingElement[] elements, string telegramDirectory) => -1;

  public virtual int SaveInPrintFile(
    ASettingElement[] elements,
    string strTxtFileName,
    string userNotes)
  {
    return -1;
  }

  public abstract string GetLanguageFromFile();

  public virtual string GetLogFile() => (string) null;

  public virtual bool WasLogFileGenerated() => false;

  [HandleProcessCorruptedStateExceptions]
  protected override void Dispose(bool disposing)
  {
    if (disposing)
    {
      try
      {
        this.DisposeSettings();
      }
      finally
      {
        base.Dispose(true);
      }
    }
    else
      base.Dispose(false);
  }
}
