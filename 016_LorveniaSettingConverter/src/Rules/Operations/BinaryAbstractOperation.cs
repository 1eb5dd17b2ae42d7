using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using System;

namespace Lorvenia.SettingConverter.Rules.Operations
{
  /// <summary>
  ///   Opération binaire abstraite
  /// </summary>
  public abstract class BinaryAbstractOperation : Operation
  {

    /// <summary>
    ///   Constructeur d'une BinaryAbstractOperation
    /// </summary>
    /// <param name="resultType"> Type de l'opération </param>
    /// <param name="type">       Type d'opérande </param>
    /// <param name="operand1">   Opérande 1</param>
    /// <param name="operand2">   Opérande 2</param>
    protected BinaryAbstractOperation(OperandResultType resultType, OperandType type, IOperand operand1, IOperand operand2) : base(resultType, type, operand1, operand2)
    {

    }

  }
}
