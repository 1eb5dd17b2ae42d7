using System;
using System.Collections.Generic;
using DataModel;
using DataModel.G5;
using RelayCom.VS4Codecs;
using VelraBex.Infrastructure.Domain.Device;
using VelraBex.Infrastructure.Enums;

namespace RelayCom.VepsetStack
{
    /// <summary>
    /// A relay as the communication stack holds it: its parameter database, the task queue that
    /// runs its reads and writes one after another, and its output matrix codec. A device read
    /// from a configuration file has no connection; writing an item then only takes the user
    /// values as the device values.
    /// </summary>
    public class Device : IDevice
    {
        private readonly object queueLock = new object();
        private readonly Queue<ISingleTaskHandler> tasks = new Queue<ISingleTaskHandler>();
        private ISingleTaskHandler activeTask;

        public Device(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public ParameterDB ParameterDB { get; internal set; }

        public MatrixCodec MatrixCodec { get; set; }

        /// <summary>
        /// The protocol-level device when there is a connection, else null.
        /// </summary>
        public DataModel.Device HLDevice { get; set; }

        public DataModel.Device GetHLDevice() => HLDevice;

        public List<Message> Messages { get; } = new List<Message>();

        /// <summary>
        /// Writes the item's user values to the device. Over a connection the driver does it;
        /// without one the user values become the device values.
        /// </summary>
        public int WriteDataItem(DBItem item)
        {
            var driver = HLDevice?.Driver;
            if (driver != null)
            {
                int result = 0;
                for (int i = 0; i < item.Parameter.Length; i++)
                {
                    result |= driver.WriteDataItem(null, i);
                }

                return result;
            }

            item.Parameter.SetDeviceValueArray(item.GetUserValueArray(), false, true);
            return 0;
        }

        /// <summary>
        /// Queues the task; with LastTaskImportance it goes before the waiting ones. Tasks run one
        /// at a time.
        /// </summary>
        public void AddTask(ISingleTaskHandler task, TaskAddingMode mode)
        {
            lock (queueLock)
            {
                if (mode == TaskAddingMode.LastTaskImportance && tasks.Count > 0)
                {
                    var waiting = tasks.ToArray();
                    tasks.Clear();
                    tasks.Enqueue(task);
                    foreach (var t in waiting)
                    {
                        tasks.Enqueue(t);
                    }
                }
                else
                {
                    tasks.Enqueue(task);
                }
            }

            StartNext();
        }

        public void DeviceTask_OnTaskOver(object sender, TaskProgressState state)
        {
            lock (queueLock)
            {
                if (ReferenceEquals(activeTask, sender))
                {
                    activeTask = null;
                }
            }

            StartNext();
        }

        public void DeviceTask_OnTaskMessageAdd(object sender, Message message)
        {
            lock (Messages)
            {
                Messages.Add(message);
            }
        }

        private void StartNext()
        {
            ISingleTaskHandler next;
            lock (queueLock)
            {
                if (activeTask != null || tasks.Count == 0)
                {
                    return;
                }

                next = activeTask = tasks.Dequeue();
            }

            next.Start();
        }

        public override string ToString() => Name;
    }
}
