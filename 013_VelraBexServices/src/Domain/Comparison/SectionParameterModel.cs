/*
 * Named section in a group that bundles basic parameters under a display name and tool tip; the
 * list starts empty.
 */
using System.Collections.Generic;

namespace VelraBex.Services.Domain.Comparison
{
    public class SectionParameterModel :IParameterModel
    {
        public SectionParameterModel()
        {
            Parameters = new List<BasicParameterModel>();
        }
       
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public string ToolTip { get; set; }
        public IList<BasicParameterModel> Parameters { get; set; }
    }
}
