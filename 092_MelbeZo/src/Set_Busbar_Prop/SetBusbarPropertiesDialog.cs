using System.Windows.Forms;

namespace Set_Busbar_Prop
{
    public class SetBusbarPropertiesDialog : Form
    {
    }
}
