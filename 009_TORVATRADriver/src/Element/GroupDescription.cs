using System;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Element
{
    /// <summary>
    /// The description a group of the description file gives a type.
    /// </summary>
    [Serializable]
    public class GroupDescription : IGroupDescription
    {
        public GroupDescription(string group, string description)
        {
            Group = group;
            Description = description;
        }

        public string Description { get; set; }

        public string Group { get; set; }
    }
}
