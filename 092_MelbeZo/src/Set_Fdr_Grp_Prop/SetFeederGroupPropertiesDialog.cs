using System.Windows.Forms;

namespace Set_Fdr_Grp_Prop
{
    public class SetFeederGroupPropertiesDialog : Form
    {
    }
}
