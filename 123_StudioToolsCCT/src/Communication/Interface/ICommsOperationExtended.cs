using CommunicationsLib;

namespace Studio.Tools.CCT.Communication.Interface
{
  /// <summary>
  /// A device operation that is set up, initialised and executed, and reports its result.
  /// </summary>
  public interface ICommsOperationExtended
  {
    cCommsOperation.eOperation Operation { get; set; }
    string FilePath { get; set; }
    eResponseCode OperationResult { get; }
    bool Initialise();
    void Execute();
  }
}
