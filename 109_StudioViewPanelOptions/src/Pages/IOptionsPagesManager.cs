/*
 * A registry of options pages keyed by name, with register, unregister, a membership test and a
 * lookup that returns Object.
 */
using System;

namespace Studio.View.Panel.Options.Pages
{
    public interface IOptionsPagesManager
    {
        void RegisterPanel(String name, IOptionsPage optionsPanel);
        void UnregisterPanel(String name);

        Object this[String name] { get; }
        Boolean Contains(String name);
    }
}
