/*
 * String-list source whose list comes from the caller, from a single string, or starts empty for
 * subclasses to fill through SrcData; GetSrcData returns that same list.
 */
using System.Collections.Generic;

namespace Studio.Data.Facade.DevicesList.Source.Text
{
    internal class SimpleText: AbstractText
    {
        private List<string> texts;
        protected List<string> SrcData {
            get
            {
                return this.texts; 
            }
        }

        public SimpleText(List<string> textsIn)
        {
            // The caller's list is kept by reference, so later changes on either side are visible
            // to both.
            this.texts = textsIn;
        }

        public SimpleText(string textIn)
        {
            this.texts = new List<string>();
            this.texts.Add(textIn);
        }

        protected SimpleText()
        {
            this.texts = new List<string>();
        }

        public override List<string> GetSrcData()
        {
            return this.texts;
        }
    }
}
