using System.Collections.Generic;

namespace Lorvenia.Data.Models
{
    /// <summary>
    /// What the matrix rules are filtered by: the matrices and connection types ticked, and texts;
    /// an empty list or text filters nothing.
    /// </summary>
    public class MatricesFilterModel
    {
        public List<string> Matrices { get; set; } = new List<string>();

        public List<string> ConnectionTypes { get; set; } = new List<string>();

        public string Description { get; set; }

        public string Input { get; set; }

        public string Output { get; set; }

        public string Condition { get; set; }

        public string ReportMessage { get; set; }

        public bool IsEmpty()
        {
            return (Matrices == null || Matrices.Count == 0) && (ConnectionTypes == null || ConnectionTypes.Count == 0)
                && string.IsNullOrEmpty(Description) && string.IsNullOrEmpty(Input) && string.IsNullOrEmpty(Output)
                && string.IsNullOrEmpty(Condition) && string.IsNullOrEmpty(ReportMessage);
        }
    }
}
