using System;
using System.Collections.Generic;

namespace Studio.Infrastructure
{
    /// <summary>
    /// Класс обертка для индексирования коллекции модулей, чтобы была возможность получить информацию о
    /// модуле по названию файлу конфигурирующей модуль информации.    
    /// </summary>
    [Serializable]
    class GenericModuleInfoCollection<ModuleClass, ModuleInfoClass> : List<ModuleInfoClass>
        where ModuleClass : class, IModule
        where ModuleInfoClass : ModuleInfo, new()
    {
        /// <summary>
        /// Matches either the stored AssemblyFile or the resolved Location, with case-sensitive
        /// comparison.
        /// </summary>
        public bool Contains(string path)
        {
            if (string.IsNullOrEmpty(path))
                return false;

            foreach (ModuleInfoClass item in this)
            {
                if (path.Equals(item.AssemblyFile))
                    return true;
                if (path.Equals(item.Location))
                    return true;
            }
            return false;
        }
    }
}
