/*
 * Enumerates command codes with explicit integers from zero to ten, so each name keeps its fixed
 * number even if members are reordered.
 */
namespace Studio.Tools.CCT.Communication
{
    public enum ExecuteCommandTag
    {
        Init = 0,
        SendBlockTo = 1,
        ReceiveBlockFrom = 2,
        SendCellTo = 3,
        ReceiveCellFrom = 4,
        ChangeDomainValue = 5,
        ChangeSubDomainValue = 6,
        ChangeVersionValue = 7,
        OpenConnection = 8,
        CloseConnection = 9,
        ChangeReferenceRecord = 10
    };
}
