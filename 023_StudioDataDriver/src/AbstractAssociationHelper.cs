/*
 * Checks whether a connected device matches the DataDevice that owns the connection proxy, and can
 * copy the device's online relay type and model into that DataDevice. Subclasses supply
 * InitModelAndSerial, whose result decides whether online data counts as read, and CompareModels.
 * CheckAssociationStatus calls them in that order and builds a set of result flags. Associate
 * needs the online type and model fields to hold values, and empties them after use.
 */
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using System;

namespace Studio.Data.Driver;


#nullable disable
public abstract class AbstractAssociationHelper : IAssociationHelper
{
  /// <summary>
  /// Online values of the device; all start null, and in this class only Associate changes them,
  /// emptying type and model.
  /// </summary>
  protected IConnectionProxy mParent;
  protected string mOnlineRelayType;
  protected string mOnlineRelayModel;
  protected string mOnlineSerialNumber;
  protected string mOnlineMinorSoftwareVersion;
  protected string mOnlineExtendedModel;
  protected string mOnlineFullSoftwareVersion;

  protected abstract bool InitModelAndSerial();

  protected abstract bool CompareModels(string offlineModel, string offlineModelId);

  /// <summary>
  /// True when the offline and the online model name are the same, case ignored.
  /// </summary>
  protected virtual bool ModelModelMatch(string offlineModel, string onlineModel)
  {
    return string.Equals(offlineModel, onlineModel, StringComparison.OrdinalIgnoreCase);
  }

  protected AbstractAssociationHelper(IConnectionProxy parent)
  {
    // A null parent is refused at once, so the other members use mParent without a check.
    this.mParent = parent != null ? parent : throw new NullReferenceException("ModbusAssociationHelper: construction error - parent is null.");
    this.mOnlineRelayType = (string) null;
    this.mOnlineRelayModel = (string) null;
    this.mOnlineSerialNumber = (string) null;
    this.mOnlineMinorSoftwareVersion = (string) null;
    this.mOnlineExtendedModel = (string) null;
    this.mOnlineFullSoftwareVersion = (string) null;
  }

  public virtual TestConnectionResultEnum CheckAssociationStatus()
  {
    // Flags build up step by step, and each failed step returns what was gathered so far. With no
    // DataDevice ancestor the proxy's own result comes back unchanged. A false InitModelAndSerial
    // stops after ConnectedOnline, and an empty offline Type stops before NameplateModelInfoRead.
    TestConnectionResultEnum connectionResultEnum = this.mParent.TestConnectionResult;
    IConnectionProxy parent = this.mParent;
    DataDevice firstParentByType = (DataDevice) ((IElementProxy) parent).Data.GetFirstParentByType<DataDevice>();
    if (firstParentByType == null)
      return connectionResultEnum;
    TestConnectionResultEnum connectionResultEnum1 = connectionResultEnum | TestConnectionResultEnum.ConnectedOnline;
    if (!this.InitModelAndSerial())
      return connectionResultEnum1;
    TestConnectionResultEnum connectionResultEnum2 = connectionResultEnum1 | TestConnectionResultEnum.DataRead;
    // Both offline values are trimmed before the comparison, so blanks around the stored model
    // never decide acceptance.
    if (this.CompareModels(firstParentByType.Model.Trim(), firstParentByType.ModelId.Trim()))
      connectionResultEnum2 |= TestConnectionResultEnum.ModelAccepted;
    if (string.IsNullOrEmpty(firstParentByType.Type))
      return connectionResultEnum2;
    TestConnectionResultEnum connectionResultEnum3 = connectionResultEnum2 | TestConnectionResultEnum.NameplateModelInfoRead;
    // This is a substring test, not equality: an offline type of "XY-200B" is accepted for an
    // online type of "XY-200".
    if (firstParentByType.Type.Contains(this.mOnlineRelayType))
      connectionResultEnum3 |= TestConnectionResultEnum.RelayTypeAccepted;
    return connectionResultEnum3;
  }

  public virtual void PostCheckAssociationStatusWork()
  {
  }

  public virtual bool Associate()
  {
    if (string.IsNullOrEmpty(this.mOnlineRelayType) || string.IsNullOrEmpty(this.mOnlineRelayModel))
      return false;
    DataDevice firstParentByType = (DataDevice) ((IElementProxy) this.mParent).Data.GetFirstParentByType<DataDevice>();
    if (firstParentByType == null)
      return false;
    firstParentByType.Type = this.mOnlineRelayType;
    firstParentByType.Model = this.mOnlineRelayModel;
    // Emptying the online values makes a second call return false until they are filled again.
    this.mOnlineRelayType = string.Empty;
    this.mOnlineRelayModel = string.Empty;
    return true;
  }

  public virtual bool IgnoreSerial() => false;

  public virtual string Serial() => string.Empty;

  public virtual string Type() => this.mOnlineRelayType;

  public virtual string Model() => this.mOnlineRelayModel;

  public virtual string PresentedModel() => this.mOnlineRelayModel;

  public virtual string SerialFieldName() => "SerialNumber";

  public virtual string MinorSoftwareVersion() => this.mOnlineMinorSoftwareVersion;
}
