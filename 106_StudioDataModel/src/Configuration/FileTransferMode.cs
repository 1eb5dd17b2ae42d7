namespace Studio.Data.Model.Configuration
{
  /// <summary>
  /// File transfer mode kept in DataDevice.IEC61850EditionMode: none, the specific (edition 1, MCL) transfer, or the CID edition 2 transfer.
  /// </summary>
  public enum FileTransferMode
  {
    NoFileTransfer = 0,
    SpecificFileTransfer = 1,
    CIDEdition2FileTransfer = 2
  }
}
