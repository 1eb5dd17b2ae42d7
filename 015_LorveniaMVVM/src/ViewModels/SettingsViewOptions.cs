using System.Collections.Generic;
using Lorvenia.Data.DeviceModels;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// How the setting picker opens: what it lists, its title, the setting it starts on and the
    /// variables it offers.
    /// </summary>
    public class SettingsViewOptions
    {
        public SettingsViewMode Mode { get; set; }

        public bool AdvancedSelected { get; set; }

        public string CustomTitle { get; set; }

        public string DisplayFullName { get; set; }

        public string Id { get; set; }

        public string IdNoProperty { get; set; }

        public string Property { get; set; }

        public List<GenericGroup> VariablesGroup { get; set; }
    }
}
