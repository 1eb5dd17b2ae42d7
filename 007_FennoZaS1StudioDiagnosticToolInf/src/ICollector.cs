using System.Collections.Generic;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Gathers one group of diagnostic information as title/message pairs.
    /// </summary>
    public interface ICollector
    {
        void Collect();

        IEnumerable<KeyValuePair<string, string>> Collected { get; }

        string InformationType { get; }
    }
}
