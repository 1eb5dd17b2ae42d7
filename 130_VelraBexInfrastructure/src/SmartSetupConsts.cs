using System;
using System.IO;

namespace VelraBex.Infrastructure
{
    public static class SmartSetupConsts
    {
        /// <summary>
        /// Folder beside the program holding the smart-setup libraries (*.xml).
        /// </summary>
        public static readonly string SmartSetupDirectoryPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartSetup");
    }
}
