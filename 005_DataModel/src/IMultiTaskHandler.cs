/*
 * Queue manager for ISingleTaskHandler tasks. AddTask queues a task in a given TaskAddingMode;
 * counts and accessors report the active and pending tasks and the active limit; events fire when
 * a task is added, starts or ends. SetOnHold pauses it, and a UI object can be attached.
 */
using VelraBex.Infrastructure.Enums;
using System;

namespace DataModel
{
    public interface IMultiTaskHandler
    {
        // 用于保存一个UI对象
        bool SetUIData(object data);
        object GetUIData();

        int GetMaxActiveTaskCount();
        int GetActiveTaskCount();

        // NOTE: 暂存列表

        int GetPendingTaskCount();
        bool HasPending();

        // OneByOnePreventive 模式最大的区别在于PreventiveTask会阻塞队列，直到当前任务停止才会重新开始
        void AddTask(ISingleTaskHandler task, TaskAddingMode mode, bool addTaskToUI);


        void ClearDoneTasks();

        event Action<IMultiTaskHandler, ISingleTaskHandler> OnTaskAdded;

        event Action<IMultiTaskHandler, ISingleTaskHandler> OnTaskStarting;

        event Action<IMultiTaskHandler, ISingleTaskHandler> OnTaskOver;
        ISingleTaskHandler GetActiveTask(int index = -1);
        ISingleTaskHandler GetPendingTask(int index = -1);
        void SetOnHold(bool hold);
    }
}
