/*
 * Holds the index, ID, title and status of one IEC 103 disturbance record as plain settable
 * properties. ID starts at -1 and Title at an empty string. Title is stored in m_strTimeStamp.
 */
using Studio.Data.Driver.Iec103;
using System;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Iec103
{
  public class AIec103DR : IDisturbance, IDisposable
  {
    public AIec103DR()
    {
      ID = -1;
      Title = string.Empty;
    }
    private void ReleaseResources()
    {
      Title = null;
    }
    
    public virtual int Idx { get{return m_iIdx ;} set{ m_iIdx = value;} }
    public virtual int ID { get{return m_iID ;} set{ m_iID = value;} }
    
    public virtual string Title { get{return m_strTimeStamp ;} set{ m_strTimeStamp = value;} }
    
    public virtual ushort Status { get{return m_usStatus ;} set{ m_usStatus = value;} }
    
    /// <summary>
    /// Always false; this getter has no backing field.
    /// </summary>
    public virtual bool IsCompressed { [return: MarshalAs(UnmanagedType.U1)] get{ return false; } }
     
    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)]bool A_0)
    {
      // Disposing drops only the Title reference, since the other fields are plain values.
      if (A_0 != false)
        Title = null;
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
  
    private int m_iIdx;
    private int m_iID;
    private ushort m_usStatus;
    private string m_strTimeStamp;
  }  
}
