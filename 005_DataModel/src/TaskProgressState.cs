/*
 * Carries one snapshot of a task's progress as event data: major and minor percentages with step
 * texts, a TaskState value and a finished flag.
 */
using System;

namespace DataModel
{
    public class TaskProgressState : EventArgs
    {
        public enum TaskState
        {
            Idle,
            Running,
            Done,
            DoneWithWarning,
            Failed,
            Cancelled,
            FailedWithWarning
        }
        public int MajorPercentage;
        public int MinorPercentage;
        public string MajorStep { get; set; }
        public string MinorStep { get; set; }

        public TaskState State { get; set; }
        /// <summary>
        /// Nothing in this class links Finished to State, so whoever raises the event must set both
        /// to agree.
        /// </summary>
        public bool Finished { get; set; }
    }
}
