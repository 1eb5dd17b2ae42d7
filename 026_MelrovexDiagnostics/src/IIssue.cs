/*
 * Defines an issue as a detection step with read-only name, description, status and message;
 * IssueStatus lists its states.
 */
namespace Melrovex.Diagnostics
{
    public enum IssueStatus
    {
        NotChecked,
        RepairNeed,
        Correct,
        Error,
        Fixed
    }

    public interface IIssue 
    {
        bool Detect();
        string Name { get;}
        string Description { get;}
        IssueStatus Status { get;}
        string Message { get;}
    }
}
