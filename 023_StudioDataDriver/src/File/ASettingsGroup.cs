/*
 * A settings element that owns child elements and derives its visible, modified and template state
 * from them. AddChild links each child back to the group as its parent, and children are reached
 * by index. Disposing the group disposes each disposable child, clears the list and then runs the
 * base cleanup.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Runtime.ExceptionServices;

namespace Studio.Data.Driver.File;


#nullable disable
[Serializable]
public abstract class ASettingsGroup : ASettingElement, ISettingsCollection
{
  protected readonly Collection<ISettingElement> m_objChilds;
  protected bool m_IsEnabled;
  protected int m_lFileId;
  protected int m_iGroupId;
  protected int m_iColumnId;
  protected int m_iCellId;

  /// <summary>
  /// The three constructors differ in the name they set: the given one, an empty string, or the
  /// base's "&lt;empty&gt;" for the parameterless one, which also sets column id -1.
  /// </summary>
  protected ASettingsGroup(string name, int fileId, int groupId, int columnId)
  {
    this.m_objChilds = new Collection<ISettingElement>();
    bool flag = false;
    try
    {
      this.m_strName = name;
      this.m_lFileId = fileId;
      this.m_iGroupId = groupId;
      this.m_iColumnId = columnId;
      flag = true;
    }
    finally
    {
      // If a field assignment throws, the base is disposed before the exception leaves the
      // constructor.
      if (!flag)
        base.Dispose(true);
    }
  }

  protected ASettingsGroup(int fileId, int groupId, int columnId)
  {
    this.m_objChilds = new Collection<ISettingElement>();
    bool flag = false;
    try
    {
      this.m_strName = string.Empty;
      this.m_lFileId = fileId;
      this.m_iGroupId = groupId;
      this.m_iColumnId = columnId;
      flag = true;
    }
    finally
    {
      if (!flag)
        base.Dispose(true);
    }
  }

  protected ASettingsGroup()
  {
    this.m_objChilds = new Collection<ISettingElement>();
    bool flag = false;
    try
    {
      this.m_iColumnId = -1;
      flag = true;
    }
    finally
    {
      if (!flag)
        base.Dispose(true);
    }
  }

  private void DisposeChildren()
  {
    IEnumerator<ISettingElement> enumerator = this.m_objChilds.GetEnumerator();
    try
    {
      while (enumerator.MoveNext())
      {
        ISettingElement current = enumerator.Current;
        (current as IDisposable)?.Dispose();
      }
    }
    finally
    {
      enumerator?.Dispose();
    }
    this.m_objChilds.Clear();
  }

  public virtual bool AddChild(ISettingElement pChild)
  {
    // Null children are refused with false and leave the list unchanged.
    if (pChild == null)
      return false;
    this.m_objChilds.Add(pChild);
    pChild.Parent = (ISettingElement) this;
    return true;
  }

  public virtual ISettingElement GetChild(int idx)
  {
      // An index outside 0 to Count - 1 returns null instead of throwing.
      return idx >= 0 && idx < this.m_objChilds.Count ? this.m_objChilds[idx] : (ISettingElement) null;
  }

  public virtual int IndexOf(ISettingElement element) => this.m_objChilds.IndexOf(element);

  public virtual int Count => this.m_objChilds.Count;

  public abstract int Column { get; }

  public override bool IsGroup => true;

  public override bool Visible
  {
    get
    {
      // The group is visible when at least one child that is an ASettingElement is visible, so an
      // empty group is hidden.
      for (int idx = 0; idx < this.Count; ++idx)
      {
        ASettingElement child = this.GetChild(idx) as ASettingElement;
        if (child != null && child.Visible)
          return true;
      }
      return false;
    }
  }

  public override bool Enabled => this.m_IsEnabled;

  public int GroupId => this.m_iGroupId;

  /// <summary>
  /// Clear only empties the list; unlike disposal, it does not dispose the removed children.
  /// </summary>
  public virtual void Clear() => this.m_objChilds.Clear();

  public override bool IsModified
  {
    // The group's own flag field is ignored: a group counts as modified when any child is, and
    // this recurses through nested groups. The setter inherited from ASettingElement still writes
    // a field that this getter never reads.
    get
    {
      for (int idx = 0; idx < this.Count; ++idx)
      {
        if (this.GetChild(idx).IsModified)
          return true;
      }
      return false;
    }
  }

  public override bool IsTemplate
  {
    get
    {
      for (int idx = 0; idx < this.Count; ++idx)
      {
        if (this.GetChild(idx).IsTemplate)
          return true;
      }
      return false;
    }
  }

  public override bool IsTemplateModified
  {
    get
    {
      for (int idx = 0; idx < this.Count; ++idx)
      {
        if (this.GetChild(idx).IsTemplateModified)
          return true;
      }
      return false;
    }
  }

  [HandleProcessCorruptedStateExceptions]
  protected override void Dispose(bool disposing)
  {
    if (disposing)
    {
      try
      {
        this.DisposeChildren();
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
