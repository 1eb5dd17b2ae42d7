using System;
using System.Collections.Generic;

using IEC103DotNetDriver.File.Iec103;

namespace Studio.View.Module.IEC103.Documents.Dialogs
{
    /// <summary>
    /// Logic picker for a DNP point: the ORed picker, which also keeps the point's value choices
    /// (the setting's index strings).
    /// </summary>
    public class DialogLogicDNP : DialogLogicOred
    {
        public IList<string> IndexStrings { get; private set; }

        public DialogLogicDNP()
            : base()
        {
        }

        [CLSCompliant(false)]
        public DialogLogicDNP(String header, LogicItemList listPossibleConfigurations, int maxNrOfSelections, System.Collections.ObjectModel.ReadOnlyCollection<string> indexStrings)
            : base(header, listPossibleConfigurations, maxNrOfSelections)
        {
            IndexStrings = indexStrings;
        }
    }
}
