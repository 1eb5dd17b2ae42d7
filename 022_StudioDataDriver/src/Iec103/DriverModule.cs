using Studio.Data.Driver;
using Studio.Data.Model;

namespace Studio.Data.Driver.Iec103
{
  /// <summary>
  /// Driver modul pro IEC 103.
  /// </summary>
  public class DriverModule : IDriverModule 
  {
    /// <summary>
    /// The identity is created once in the constructor, so Uid returns the same object for the life
    /// of the module.
    /// </summary>
    private DriverId mDriverId;
    
    /// <summary>
    /// Constructor
    /// </summary>
    public DriverModule()
    {
      // This module is fixed to the IEC103EVM protocol type.
      mDriverId = new DriverId(ProtocolTypeEnum.IEC103EVM);
    }

    /// <summary>
    /// Returns driver manager
    /// </summary>
    public virtual IDriverManager GetManager()
    {
      // Every module instance returns the one shared manager from GetInstance rather than a
      // manager of its own.
      return DriverManager.GetInstance();
    }

    /// <summary>
    /// Returns driver UID
    /// </summary>
    public virtual DriverId Uid
    {
      get{return mDriverId;}
    }
  }
}
