using System.Collections.Generic;
using System.Xml;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Reads the inquiry (Questions.xml): one Tab element per page, holding Group elements of
    /// Question (Type Text, Choice with Option elements, or Check) and Text elements.
    /// </summary>
    public class QuestionsXmlReader
    {
        private readonly Queue<GroupControl> mTabs = new Queue<GroupControl>();

        public QuestionsXmlReader(string filePath)
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(filePath);

            foreach (XmlElement tab in doc.SelectNodes("/Questions/Tab"))
            {
                GroupControl group = new GroupControl(tab.GetAttribute("Name"),
                    bool.TrueString.Equals(tab.GetAttribute("Collectable"), System.StringComparison.OrdinalIgnoreCase));
                foreach (XmlElement groupElement in tab.SelectNodes("Group"))
                    group.Groups.Add(groupElement);
                mTabs.Enqueue(group);
            }
        }

        /// <summary>
        /// The pages in file order.
        /// </summary>
        public Queue<GroupControl> Tabs
        {
            get { return mTabs; }
        }
    }
}
