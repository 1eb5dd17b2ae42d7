/*
 * Carries the parent element and the changed element of a configuration change as event data; both
 * are stored as given and only read back.
 */
using Studio.Data.Model;
using System;

namespace Studio.Data.Driver;


#nullable disable
public class AConfigurationElementChangedEventArgs : EventArgs
{
  private IElement m_pParent;
  private IElement m_pElement;

  public AConfigurationElementChangedEventArgs(IElement parent, IElement element)
  {
    this.m_pParent = parent;
    this.m_pElement = element;
  }

  public IElement Element => this.m_pElement;

  public IElement Parent => this.m_pParent;
}
