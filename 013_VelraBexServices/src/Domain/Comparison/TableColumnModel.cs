/*
 * Base for table columns, holding a name, display text, a tool tip, a read-only flag and a
 * visibility column flag.
 */
namespace VelraBex.Services.Domain.Comparison
{
    public class TableColumnModel
    {
        public bool VisibilityColumn { get; set; }
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public string ToolTip { get; set; }
        public bool IsReadOnly { get; set; }
    }
}
