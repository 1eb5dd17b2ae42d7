/*
 * Base class for issues that can be detected and repaired. It takes the name and description in
 * its constructor. It exposes status and message, which only subclasses may set. Detect and Fix
 * are left to each subclass.
 */
namespace Melrovex.Diagnostics
{
    public abstract class AbstractFixableIssue : IFixableIssue
    {
        string mName;
        public string Name
        {
            get
            {
                return mName;
            }
            protected set
            {
                mName = value;
            }
        }

        string mDescription;
        public string Description
        {
            get
            {
                return mDescription;
            }
            protected set
            {
                mDescription = value;
            }
        }

        /// <summary>
        /// Starts as NotChecked, the enum's first member, until a subclass sets it.
        /// </summary>
        IssueStatus mStatus;
        public IssueStatus Status
        {
            get
            {
                return mStatus;
            }
            protected set
            {
                mStatus = value;
            }
        }

        /// <summary>
        /// Stays null until a subclass assigns it.
        /// </summary>
        string mMessage;
        public string Message
        {
            get
            {
                return mMessage;
            }
            protected set
            {
                mMessage = value;
            }
        }

        public AbstractFixableIssue(string name, string description)
        {
            mName = name;
            mDescription = description;
        }

        public abstract bool Detect();

        public abstract bool Fix();
    }
}
