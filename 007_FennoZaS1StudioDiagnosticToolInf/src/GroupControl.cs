using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// One page of the inquiry: its groups become group boxes, each question a panel of the
    /// question label and its answer controls.
    /// </summary>
    public class GroupControl
    {
        private readonly List<XmlElement> mGroups = new List<XmlElement>();

        public GroupControl(string name, bool collectable)
        {
            Name = name;
            Collectable = collectable;
        }

        public string Name { get; private set; }

        /// <summary>
        /// Whether the answers of this page go into the report.
        /// </summary>
        public bool Collectable { get; private set; }

        public List<XmlElement> Groups
        {
            get { return mGroups; }
        }

        /// <summary>
        /// The page, titled with its 1-based number and name.
        /// </summary>
        public TabPage ConvertToTabPage(int index)
        {
            TabPage tabPage = new TabPage(string.Format("{0}. {1}", index, Name));
            tabPage.AutoScroll = true;
            int top = 5;

            foreach (XmlElement groupElement in mGroups)
            {
                GroupBox groupBox = new GroupBox();
                groupBox.Text = groupElement.GetAttribute("Name");
                groupBox.Location = new Point(5, top);
                int panelTop = 0;

                foreach (XmlElement item in groupElement.ChildNodes.OfType<XmlElement>())
                {
                    UserControl panel = new UserControl();
                    if (item.Name == "Text")
                    {
                        panel.Controls.Add(new Label { Text = item.InnerText });
                    }
                    else
                    {
                        string type = item.GetAttribute("Type");
                        if (type == "Check")
                        {
                            panel.Controls.Add(new CheckBox { Text = item.GetAttribute("Text") });
                        }
                        else
                        {
                            panel.Controls.Add(new Label { Text = item.GetAttribute("Text") });
                            if (type == "Choice")
                            {
                                foreach (XmlElement option in item.SelectNodes("Option"))
                                    panel.Controls.Add(new RadioButton { Text = option.InnerText });
                            }
                            else
                            {
                                panel.Controls.Add(new TextBox());
                            }
                        }
                    }

                    panel.SetControlsInPanel();
                    panel.Location = new Point(0, panelTop);
                    panel.Size = new Size(740, 20 + panel.Controls.Count * 20);
                    panelTop += panel.Height - 15;
                    groupBox.Controls.Add(panel);
                }

                groupBox.Size = new Size(750, panelTop + 25);
                tabPage.Controls.Add(groupBox);
                top += groupBox.Height + 5;
            }

            return tabPage;
        }
    }
}
