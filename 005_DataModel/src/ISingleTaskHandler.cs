/*
 * One cancellable task that reports its progress. Start runs it, the major and minor step and
 * percentage methods update its TaskProgressState, and TaskOver and TaskFinished close it through
 * their events. It also carries a SafeTokenSource for cancelling the whole task, the Task object
 * of its thread, a message log and a UI object for handlers that run afterwards.
 */
using VelraBex.Infrastructure.Common;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace DataModel
{
    public interface ISingleTaskHandler
    {
        string UniqueKey { get; }
        bool IsCommunicationTask { get; }

        // 获取任务的CancellationTokenSource，取消整个任务的执行
        SafeTokenSource GetCancellationTokenSource();
        void SetCancellationTokenSource(SafeTokenSource tokenSource);

        // 用于直接对UI线程进行自操作
        // 特别注意！！！
        // 为了保证CommunicationTask的线程安全，该方法被严格封闭在.Run(...)中
        // 外部不应该直接访问该变量进行InvokeAsync()
        CancellationToken GetCancellationToken();

        // 用于保留线程对象，保证SingleTaskHandler和DataLink中的线程管理保持一致
        // 也有助于Debug.
        void SetThreadObject(Task task);
        Task GetThreadObject();

        // 用于保存一个UI对象(ViewModel)，方便UI的After事件处理
        bool SetUIData(object data);
        object GetUIData();

        /// <summary>
        /// OnTaskStarting is a settable property, not an event, so assigning it replaces any
        /// handler set before.
        /// </summary>
        void Start();

        event EventHandler<TaskProgressState> StepChangedMajor;

        event EventHandler<TaskProgressState> StepChangedMinor;

        event EventHandler<TaskProgressState> OnTaskOver;

        /// <summary>
        /// Notifies when the task starts
        /// </summary>
        Action OnTaskStarting { get; set; }

        event EventHandler<TaskProgressState> OnTaskFinished;

        TaskProgressState GetState();

        MessageLog GetMessageLog();

        void UpdateMajorPercentage(int percent);

        void UpdateMinorPercentage(int percent);

        void SetMajorStep(string title);

        void SetMinorStep(string title);

        void UpdatedState();

        void TaskOver(TaskProgressState.TaskState state);


        // Message Log
        void AddMessage(string msg, Message.Priority priority = Message.Priority.Debug);
        bool IsCancellationRequested();
        void TaskFinished();
    }
}
