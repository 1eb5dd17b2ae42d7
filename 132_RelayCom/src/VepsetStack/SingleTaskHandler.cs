using System;
using System.Threading;
using System.Threading.Tasks;
using DataModel;
using VelraBex.Infrastructure.Common;

namespace RelayCom.VepsetStack
{
    /// <summary>
    /// A device task: the work is a Task handed in with SetThreadObject and run by Start; progress,
    /// messages and the end state are reported through the events.
    /// </summary>
    public class SingleTaskHandler : ISingleTaskHandler
    {
        private readonly TaskProgressState state = new TaskProgressState { State = TaskProgressState.TaskState.Idle };
        private readonly MessageLog messageLog = new MessageLog();
        private SafeTokenSource tokenSource = new SafeTokenSource();
        private Task threadObject;
        private object uiData;

        public SingleTaskHandler(Device device, bool isCommunicationTask)
        {
            Device = device;
            IsCommunicationTask = isCommunicationTask;
        }

        public event EventHandler<TaskProgressState> StepChangedMajor;

        public event EventHandler<TaskProgressState> StepChangedMinor;

        public event EventHandler<TaskProgressState> OnTaskOver;

        public event EventHandler<TaskProgressState> OnTaskFinished;

        public event EventHandler<Message> OnTaskMessageAdd;

        public Device Device { get; }

        public string UniqueKey { get; } = Guid.NewGuid().ToString();

        public bool IsCommunicationTask { get; }

        public Action OnTaskStarting { get; set; }

        public SafeTokenSource GetCancellationTokenSource() => tokenSource;

        public void SetCancellationTokenSource(SafeTokenSource source) => tokenSource = source;

        public CancellationToken GetCancellationToken() => tokenSource.Token;

        public bool IsCancellationRequested() => tokenSource.IsCancellationRequested;

        public void SetThreadObject(Task task) => threadObject = task;

        public Task GetThreadObject() => threadObject;

        public bool SetUIData(object data)
        {
            uiData = data;
            return true;
        }

        public object GetUIData() => uiData;

        /// <summary>
        /// Runs the work; when it ends the task is over (Done, Failed or Cancelled).
        /// </summary>
        public void Start()
        {
            OnTaskStarting?.Invoke();
            state.State = TaskProgressState.TaskState.Running;
            if (threadObject == null)
            {
                TaskOver(TaskProgressState.TaskState.Done);
                return;
            }

            threadObject.ContinueWith(t => TaskOver(t.IsCanceled ? TaskProgressState.TaskState.Cancelled
                : t.IsFaulted ? TaskProgressState.TaskState.Failed : TaskProgressState.TaskState.Done));
            if (threadObject.Status == TaskStatus.Created)
            {
                threadObject.Start();
            }
        }

        public TaskProgressState GetState() => state;

        public MessageLog GetMessageLog() => messageLog;

        public void UpdateMajorPercentage(int percent) => state.MajorPercentage = percent;

        public void UpdateMinorPercentage(int percent) => state.MinorPercentage = percent;

        public void SetMajorStep(string title)
        {
            state.MajorStep = title;
            StepChangedMajor?.Invoke(this, state);
        }

        public void SetMinorStep(string title)
        {
            state.MinorStep = title;
            StepChangedMinor?.Invoke(this, state);
        }

        public void UpdatedState() => StepChangedMajor?.Invoke(this, state);

        public void TaskOver(TaskProgressState.TaskState endState)
        {
            state.State = endState;
            state.Finished = true;
            OnTaskOver?.Invoke(this, state);
        }

        public void TaskFinished() => OnTaskFinished?.Invoke(this, state);

        public void AddMessage(string msg, Message.Priority priority = Message.Priority.Debug)
        {
            messageLog.AddMessage(msg, priority);
            OnTaskMessageAdd?.Invoke(this, new Message { m_Text = msg, m_Priority = priority });
        }
    }
}
