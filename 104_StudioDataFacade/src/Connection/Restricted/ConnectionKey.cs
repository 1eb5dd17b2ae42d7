/*
 * Value key made of protocol type, port type and a FileTransferModeEnabled flag. ConnectionsPolicy
 * uses it to find the policy-matrix row for a requested or active connection. Equality compares
 * all three values, so a ConnectionKeyWithFTM and a plain key with the same protocol and port are
 * different keys.
 */
using System.Reflection;

using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.Connection.Restricted
{
  internal class ConnectionKey
  {
    public ProtocolTypeEnum ProtocolType
    {
      get;
      private set;
    }

    public PortTypeEnum PortType
    {
      get;
      private set;
    }

    /// <summary>
    /// The protected setter lets ConnectionKeyWithFTM turn the flag on; the base constructor always
    /// starts it false.
    /// </summary>
    public bool FileTransferModeEnabled
    {
      get;
      protected set;
    }

    public ConnectionKey(ProtocolTypeEnum nProtocolType, PortTypeEnum nPortType)
    {
      ProtocolType = nProtocolType;
      PortType = nPortType;
      FileTransferModeEnabled = false;
    }

    public override bool Equals(object nObj)
    {
      if (nObj == null || !(nObj is ConnectionKey))
      {
        return false;
      }

      return ((ConnectionKey)nObj).FileTransferModeEnabled == this.FileTransferModeEnabled &&
             ((ConnectionKey)nObj).ProtocolType == this.ProtocolType &&
             ((ConnectionKey)nObj).PortType == this.PortType;
    }

    /// <summary>
    /// The hash is folded over every public property found by reflection: it starts at 31, and each
    /// non-null value gives h = (29 * h) XOR value hash. Equal keys therefore hash alike.
    /// </summary>
    public override int GetHashCode()
    {
      PropertyInfo[] lProperties = this.GetType().GetProperties();
      int lHash = 31;
      foreach (PropertyInfo lProperty in lProperties)
      {
        if (lProperty != null)
        {
          object lValue = lProperty.GetValue(this, null);
          if (lValue != null)
            lHash = 29 * lHash ^ lValue.GetHashCode();
        }
      }
      return lHash;
    }
  }
}
