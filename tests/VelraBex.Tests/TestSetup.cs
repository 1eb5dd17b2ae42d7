using System;
using System.Collections.Generic;
using System.IO;
using RelayCom.VepsetStack;
using VelraBex.Common;
using VelraBex.Infrastructure.Domain;
using VelraBex.Infrastructure.Enums;

namespace VelraBex.Tests
{
    /// <summary>
    /// Starts the container as the host program does (the services' Autofac module is found
    /// through this assembly's references) and builds configurations in memory.
    /// </summary>
    public static class TestSetup
    {
        private static readonly object Lock = new object();
        private static bool registered;

        public static void RegisterContainer()
        {
            lock (Lock)
            {
                if (!registered)
                {
                    IoC.RegisterContainer(new Settings());
                    registered = true;
                }
            }
        }

        public static string TempFolder()
        {
            var folder = Path.Combine(Path.GetTempPath(), "VelraBexTests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>
        /// A configuration with one view holding the given parameters (name, range, options, value).
        /// </summary>
        public static ParameterDB Configuration(string device, string view, params (string Name, RangeType Range, string[] Options, string Value)[] parameters)
        {
            var db = new ParameterDB(new Device(device));
            var menu = db.AddMenu(view, view + " view");
            foreach (var p in parameters)
            {
                db.AddItem(menu.VS_DBItem, p.Name, p.Name, p.Range, p.Options, 16).SetDeviceValue(p.Value, false);
            }

            return db;
        }

        private class Settings : IApplicationSettings
        {
            public bool SysMode => false;
        }
    }

    internal class MessageLogger : IMessageLogger
    {
        public List<(string Message, TaskTreeItemType Type)> Messages { get; } = new List<(string, TaskTreeItemType)>();

        public void AddLogMessage(string message, TaskTreeItemType type) => Messages.Add((message, type));
    }
}
