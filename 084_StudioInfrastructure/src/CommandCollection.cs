/*
 * Keys commands by Name, so each name maps to one command and adding a second command with the
 * same name throws.
 */
using System.Collections.ObjectModel;

namespace Studio.Infrastructure
{
    public class CommandCollection : KeyedCollection<string, Command>
    {
        protected override string GetKeyForItem(Command item)
        {
            return item.Name;
        }
    }
}
