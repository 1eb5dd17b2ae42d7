using System.IO;
using IEC103DotNetDriver.Bridge;

namespace Studio.Data.Driver.File.Iec103
{
    public partial class AIec103RelayTypeCollection
    {
        /// <summary>
        /// The device series (relay types), their models and languages, as the .NET bridge finds
        /// them in the data model directory (Iec103GetSeriesMap); empty while the bridge has no
        /// data model directory.
        /// </summary>
        protected override bool LoadCollection()
        {
            Clear();
            string directory = AIec103DotNetFileDll.Iec103GetDataModelDir();
            Iec103SeriesMap series;
            if (!string.IsNullOrEmpty(directory) && Directory.Exists(directory) && AIec103DotNetFileDll.Iec103GetSeriesMap(out series) == 0)
            {
                foreach (var seriesEntry in series)
                {
                    AIec103RelayType type = new AIec103RelayType { Name = seriesEntry.Key };
                    foreach (var modelEntry in seriesEntry.Value)
                    {
                        AIec103RelayModel model = new AIec103RelayModel(type) { Name = modelEntry.Key };
                        foreach (string language in modelEntry.Value.Keys)
                        {
                            model.Languages.Add(new AIec103LangDesc(model) { Name = language });
                        }
                        type.Models.Add(model);
                    }
                    Add(type);
                }
            }

            Loaded = true;

            return true;
        }
    }
}
