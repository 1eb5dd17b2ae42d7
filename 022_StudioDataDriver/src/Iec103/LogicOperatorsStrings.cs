namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// Vycet retezcu operatoru v logice.
    /// </summary>
    public class LogicOperatorsStrings
    {
        public LogicOperatorsStrings()
        {

        }

        /// <summary>
        /// These are plain static fields, not constants, so assigning them changes the text of
        /// every operator produced afterwards.
        /// </summary>
        public static string OperatorOR = "or";
        public static string OperatorAND = "and";
        public static string OperatorNOT = "not";
    }

 }
