/*
 * Common state for one settings element: name, parent link, modified and template flags,
 * description, user note and a numeric id. The Description and UserNote setters turn null into an
 * empty string, while Name and the flags are stored as given. Disposing only drops the parent
 * link.
 */
using System;

namespace Studio.Data.Driver.File;


#nullable disable
[Serializable]
public abstract class ASettingElement : ISettingElement, IDisposable
{
  protected int m_iElementId;
  protected string m_strName;
  protected ISettingElement m_pParent;
  protected bool m_bModified;
  protected bool m_bIsTemplate;
  protected bool m_bIsTemplateModified;
  protected string m_strDescription;
  protected string m_strUserNote;

  protected ASettingElement()
  {
    this.m_strDescription = string.Empty;
    // Name starts as "<empty>" and Description as an empty string; UserNote stays null until it is
    // set.
    this.m_strName = "<empty>";
  }

  private void ReleaseParent() => this.m_pParent = (ISettingElement) null;

  public virtual string Name
  {
    get => this.m_strName;
    set => this.m_strName = value;
  }

  public virtual ISettingElement Parent
  {
    get => this.m_pParent;
    set => this.m_pParent = value;
  }

  public virtual bool IsModified
  {
    get => this.m_bModified;
    set => this.m_bModified = value;
  }

  public virtual bool IsTemplate
  {
    get => this.m_bIsTemplate;
    set => this.m_bIsTemplate = value;
  }

  public virtual bool IsTemplateModified
  {
    get => this.m_bIsTemplateModified;
    set => this.m_bIsTemplateModified = value;
  }

  public virtual string Description
  {
    get => this.m_strDescription;
    set => this.m_strDescription = value == null ? string.Empty : value;
  }

  public virtual string UserNote
  {
    get => this.m_strUserNote;
    set => this.m_strUserNote = value == null ? string.Empty : value;
  }

  /// <summary>
  /// Holds the number that GenerateIdForStructure assigns in its depth-first walk.
  /// </summary>
  public virtual int GenericId
  {
    get => this.m_iElementId;
    set => this.m_iElementId = value;
  }

  public virtual bool IsUnitSymbol => false;

  public abstract bool IsGroup { get; }

  public abstract bool Visible { get; }

  public abstract bool Enabled { get; }

  /// <summary>
  /// The parent itself is not disposed; only the reference to it is dropped.
  /// </summary>
  protected virtual void Dispose(bool disposing)
  {
    if (disposing)
      this.ReleaseParent();
  }

  public void Dispose()
  {
    this.Dispose(true);
    GC.SuppressFinalize((object) this);
  }
}
