namespace CommunicationsLib
{
  /// <summary>
  /// The curve tool's device operations: which product is addressed, what is done and which
  /// settings buffer an upload reads.
  /// </summary>
  public class cCommsOperation
  {
    public enum PRODUCT_TYPE
    {
      NOT_DEFINED,
      COURIER,
      // the curve tool's relays (B3 family) talk Courier
      B3 = COURIER,
    }

    public enum eOperation
    {
      DISCONNECT,
      UPLOAD,
      DOWNLOAD,
      READ_BLOCK,
      WRITE_BLOCK,
    }

    public enum eUploadBufferSource
    {
      SettingsBuffer,
      ShadowBuffer,
    }
  }
}
