using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using System;

namespace Lorvenia.SettingConverter.Rules.Operations
{
  /// <summary>
  ///   Opération Scalaire numérique unitaire abstraite
  /// </summary>
  public abstract class UnaryScalarNumericalAbstractOperation : UnaryScalarToScalarAbstractOperation
  {
    /// <summary>
    ///   Constructeur d'une UnaryAbstractOperation
    /// </summary>
    /// <param name="type">       Type d'opérande </param>
    /// <param name="operand">    Opérande </param>
    protected UnaryScalarNumericalAbstractOperation(OperandType type, IOperand operand) : base(type, operand)
    {
    }

    /// <summary>
    /// Numeric result rendered as text through Globals.InternalFormatProvider rather than the
    /// current thread culture, so the output does not change with the machine's regional settings.
    /// </summary>
    public override string GetValue()
    {
      // Retourne la valeur string de l'opération
      return this.GetDoubleValue().ToString(Globals.InternalFormatProvider);
    }

    /// <summary>
    /// Same formatting for the value in the given unit; NaN or infinite results come out as the
    /// provider's symbols instead of throwing.
    /// </summary>
    public override string GetValue(IUnit unit)
    {
      // Retourne la valeur string de l'opération avec l'unité passée en paramètre
      return this.GetDoubleValue(unit).ToString(Globals.InternalFormatProvider);
    }
  }
}
