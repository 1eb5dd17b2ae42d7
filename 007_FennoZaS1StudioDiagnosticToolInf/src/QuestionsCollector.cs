using System.Windows.Forms;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Reports the user's answers to the questions of one inquiry group box: the question (a
    /// label) as title and the text typed or the option chosen as message; a check box reports its
    /// own text with Yes or No.
    /// </summary>
    public class QuestionsCollector : AbstractCollector
    {
        private readonly GroupBox mGroup;
        private readonly bool mAnsweredOnly;

        /// <summary>
        /// With answeredOnly, questions left empty are not reported.
        /// </summary>
        public QuestionsCollector(GroupBox group, bool answeredOnly) : base(group.Text)
        {
            mGroup = group;
            mAnsweredOnly = answeredOnly;
        }

        protected override void OnCollect()
        {
            foreach (Control panel in mGroup.Controls)
            {
                string question = string.Empty;
                string answer = string.Empty;
                foreach (Control control in panel.Controls)
                {
                    if (control is Label)
                    {
                        question = control.Text;
                    }
                    else if (control is CheckBox)
                    {
                        Report(control.Text, ((CheckBox)control).Checked ? "Yes" : "No");
                    }
                    else if (control is RadioButton)
                    {
                        if (((RadioButton)control).Checked)
                            answer = control.Text;
                    }
                    else if (control is TextBox)
                    {
                        answer = control.Text;
                    }
                }

                if (question.Length > 0 && (answer.Length > 0 || !mAnsweredOnly))
                    Report(question, answer);
            }
        }
    }
}
