/*
 * Wraps a protocol type as a key with value equality, so two DriverId objects for the same
 * protocol compare equal and hash alike.
 */
using Studio.Data.Model;
using System.Reflection;

namespace Studio.Data.Driver;


#nullable disable
public class DriverId
{
  private ProtocolTypeEnum mKey;

  public DriverId(ProtocolTypeEnum protocolType) => this.mKey = protocolType;

  public ProtocolTypeEnum Key => this.mKey;

  public override bool Equals(object nObj)
  {
    DriverId driverId = nObj as DriverId;
    return (object) driverId != null && driverId.mKey == this.mKey;
  }

  public override int GetHashCode()
  {
    this.GetType().GetProperties();
    int hashCode = 31;
    // Hashes each public property through reflection, starting at 31. For a Key whose hash code is
    // 5, the result is 5 ^ (31 * 29) = 5 ^ 899 = 902.
    PropertyInfo[] properties = this.GetType().GetProperties();
    for (int index = 0; index < properties.Length; ++index)
    {
      PropertyInfo propertyInfo = properties[index];
      if (propertyInfo != (PropertyInfo) null)
      {
        object hashObj = propertyInfo.GetValue((object) this, (object[]) null);
        if (hashObj != null)
          hashCode = hashObj.GetHashCode() ^ hashCode * 29;
      }
    }
    return hashCode;
  }
}
