namespace Lorvenia.SettingConverter.Rules.Operations
{
    using Interface.Rules.Operands;

    /// <summary>
    /// Classe che rappresenta un'astrazione per le operazioni ternarie
    /// </summary>
    public abstract class TernaryAbstractOperation : Operation
    {
        /// <summary>
        /// Inizializza una nuova istanza della classe TernaryAbstractOperation
        /// </summary>
        /// <param name="resultType">Il tipo di risultato che ritorna l'operazione</param>
        /// <param name="type">Il tipo di operazione</param>
        /// <param name="operand1">Il primo operando</param>
        /// <param name="operand2">Il secondo operando</param>
        /// <param name="operand3">Il terzo operando</param>
        protected TernaryAbstractOperation(OperandResultType resultType, OperandType type, IOperand operand1, IOperand operand2, IOperand operand3)
            : base(resultType, type, operand1, operand2, operand3)
        {
        }
    }
}
