/*
 * Builds the nodes of a rule expression tree: the abstract Operation keeps an ordered list of
 * child operands, rejects null children at construction and, through InitUnits, fixes both the
 * unit its children are compared or computed in and the unit of its own result, chosen by
 * operation type. The concrete classes below (text concatenation, the equal, not-equal, less and
 * less-or-equal comparisons, logical not and or) evaluate by reading their children's values and
 * render themselves through the format strings in RuleConsts. Units are worked out once, inside
 * each constructor, after the operand list is filled; the later SetOperand, AddOperand and
 * DeleteOperand calls change the list without running InitUnits again. The protected exception
 * builders let derived classes report wrong argument types in one shared message shape.
 */
using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Operations;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;
using Lorvenia.SettingConverter.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Units;

namespace Lorvenia.SettingConverter.Rules.Operations
{

  #region Operation

  /// <summary>
  /// Base of every operation node; the arity passed to the base constructor comes from which
  /// constructor overload runs, so it always matches the operand count given at creation.
  /// </summary>
  public abstract class Operation : Operand, IOperation
  {
    /// <summary>
    /// Child nodes in evaluation and display order; index 0 is the first argument of every message
    /// and evaluation below.
    /// </summary>
    protected List<IOperand> operands;
    /// <summary>
    /// Unit both operands are read in for numeric work, set by InitUnits; it stays null for the
    /// operation types that do not check units.
    /// </summary>
    protected IUnit operandsUnit;

    /// <summary>
    /// Unary form: exactly one non-null child, then units are derived from it.
    /// </summary>
    protected Operation(OperandResultType resultType, OperandType type, IOperand operand)
      : base(OperandArity.Unary, resultType, type)
    {
      if (operand == null)
      {
        throw new ExpressionException(ExpressionExceptionType.NullOperandException, Resources.NullOperand);
      }

      operands = new List<IOperand> { operand };
      InitUnits();
    }

    protected Operation(OperandResultType resultType, OperandType type, IOperand operand1, IOperand operand2)
      : base(OperandArity.Binary, resultType, type)
    {
      if ((operand1 == null) || (operand2 == null))
      {
        throw new ExpressionException(ExpressionExceptionType.NullOperandException, Resources.NullOperand);
      }

      operands = new List<IOperand> { operand1, operand2 };
      InitUnits();
    }

    protected Operation(OperandResultType resultType, OperandType type, IOperand operand1, IOperand operand2, IOperand operand3)
      : base(OperandArity.Ternary, resultType, type)
    {
      if ((operand1 == null) || (operand2 == null) || (operand3 == null))
      {
        throw new ExpressionException(ExpressionExceptionType.NullOperandException, Resources.NullOperand);
      }

      operands = new List<IOperand> { operand1, operand2, operand3 };
      InitUnits();
    }

    /// <summary>
    /// Variable-length form used by Concat, Or and the other multary operations; at least one
    /// operand is required.
    /// </summary>
    protected Operation(OperandResultType resultType, OperandType type, IEnumerable<IOperand> operands)
      : base(OperandArity.Multary, resultType, type)
    {
      // A null sequence, an empty one or one holding any null item all raise the same
      // NullOperandException; the sequence is enumerated more than once here and again below, so a
      // lazily built one must yield the same items each time.
      if ((operands == null) || (operands.Count() == 0) || (operands.Any(x => x == null)))
      {
        throw new ExpressionException(ExpressionExceptionType.NullOperandException, Resources.NullOperand);
      }

      // The items are copied into a new list, so adding to or removing from the caller's
      // collection afterwards does not change this node.
      this.operands = new List<IOperand>(operands);
      InitUnits();
    }

    /// <summary>
    /// Chooses operandsUnit and the result unit from Type and the children's units; any branch that
    /// needs a combined unit throws InconsistentUnitsException when the Unit helper returns null.
    /// </summary>
    protected void InitUnits()
    {
      List<IUnit> units = operands.Select(x => x.Unit).ToList();

      switch (Type)
      {
        // Logical, text, conversion and bit operations: children's units are not checked at all
        // and the result gets a fresh default Unit.
        case OperandType.Condition:
        case OperandType.Subcondition:
        case OperandType.Not:
        case OperandType.Exists:
        case OperandType.And:
        case OperandType.Or:
        case OperandType.IsInt:
        case OperandType.IsUInt:
        case OperandType.IsDouble:
        case OperandType.Matches:
        case OperandType.MatchesRegex:
        case OperandType.StartsWith:
        case OperandType.EndsWith:
        case OperandType.Contains:
        case OperandType.Sqrt:
        case OperandType.BoolToInt:
        case OperandType.BoolToUInt:
        case OperandType.BinToInt:
        case OperandType.BinToUInt:
        case OperandType.HexToInt:
        case OperandType.HexToUInt:
        case OperandType.CharAt:
        case OperandType.Append:
        case OperandType.Concat:
        case OperandType.Join:
        case OperandType.Split:
        case OperandType.Sort:
        case OperandType.ClearBit:
        case OperandType.SetBit:
        case OperandType.TestBit:
          operandsUnit = null;
          unit = new Unit();
          break;

        // Comparisons need both sides in one shared unit so the numeric branches of GetBoolValue
        // can read them with operandsUnit; the result is a bool, so it carries a default Unit
        // rather than the shared one.
        case OperandType.Equal:
        case OperandType.NotEqual:
        case OperandType.LessThan:
        case OperandType.LessThanOrEqual:
        case OperandType.GreaterThan:
        case OperandType.GreaterThanOrEqual:
          operandsUnit = Units.Unit.GetCommonUnit(units);
          if (operandsUnit == null)
          {
            throw NewInconsistentUnitsException(units);
          }
          unit = new Unit();
          break;

        case OperandType.ToUnit:
          // The common-unit check only validates that the units fit together; its result is then
          // discarded and replaced by the last operand's unit, so ToUnit(value, target) yields a
          // value in target's unit.
          operandsUnit = Units.Unit.GetCommonUnit(units);
          if (operandsUnit == null)
          {
            throw NewInconsistentUnitsException(units);
          }
          operandsUnit = units.LastOrDefault();
          unit = operandsUnit;
          break;

        case OperandType.Pow:
          // Only the unit returned by GetFirstUnitOnly is kept, and it becomes the result unit.
          operandsUnit = Units.Unit.GetFirstUnitOnly(units);
          if (operandsUnit == null)
          {
            throw NewInconsistentUnitsException(units);
          }
          unit = operandsUnit;
          break;

        // Same-unit arithmetic and rounding: all children must share a unit, and the result is
        // expressed in it, e.g. adding two lengths gives a length.
        case OperandType.Abs:
        case OperandType.Negate:
        case OperandType.Ceiling:
        case OperandType.Floor:
        case OperandType.Truncate:
        case OperandType.Add:
        case OperandType.Subtract:
        case OperandType.Min:
        case OperandType.Max:
          operandsUnit = Units.Unit.GetCommonUnit(units);
          if (operandsUnit == null)
          {
            throw NewInconsistentUnitsException(units);
          }
          unit = operandsUnit;
          break;

        // The result unit comes from combining the children's units, not from requiring them to
        // match; a null combination means they cannot be multiplied.
        case OperandType.Multiply:
          operandsUnit = Units.Unit.GetMultiplicationUnit(units);
          if (operandsUnit == null)
          {
            throw NewInconsistentUnitsException(units);
          }
          unit = operandsUnit;
          break;

        // As with Multiply, the division helper produces the derived unit of the quotient.
        case OperandType.Divide:
          operandsUnit = Units.Unit.GetDivisionUnit(units);
          if (operandsUnit == null)
          {
            throw NewInconsistentUnitsException(units);
          }
          unit = operandsUnit;
          break;

        case OperandType.Result:
        case OperandType.AtKey:
        case OperandType.AtIndex:
          operandsUnit = null;
          // The result keeps the unit of its first operand, the value or collection it is read
          // from; no consistency check is made.
          unit = operands.FirstOrDefault()?.Unit;
          break;

        // Any OperandType not listed above fails construction, so a new operation type must be
        // added to one of these groups before it can be built.
        default:
          throw new ExpressionException(
            ExpressionExceptionType.ArgumentException,
            Resources.InvalidOperand
          );
      }
    }

    /// <summary>
    /// Count as it stands now, including any AddOperand or DeleteOperand changes made after
    /// construction.
    /// </summary>
    public int GetOperandCount()
    {
      return operands.Count;
    }

    public IOperand GetOperand(int index)
    {
      // Valid indexes run from 0 to Count - 1; the message receives both the bad index and the
      // current count.
      if ((index < 0) || (index >= operands.Count))
      {
        throw new ExpressionException(
          ExpressionExceptionType.IndexOutOfRangeException, 
          string.Format(
            Globals.ErrorMessageFormatProvider,
            Resources.IndexOutOfRange, 
            index,
            operands.Count
          )
        );
      }

      return operands[index];
    }

    /// <summary>
    /// Replaces a child in place; the range check comes before the null check, so a bad index is
    /// reported even when the operand is also null.
    /// </summary>
    public void SetOperand(int index, IOperand operand)
    {
      if ((index < 0) || (index >= operands.Count))
      {
        throw new ExpressionException(
          ExpressionExceptionType.IndexOutOfRangeException,
          string.Format(
            Globals.ErrorMessageFormatProvider,
            Resources.IndexOutOfRange,
            index,
            operands.Count
          )
        );
      }

      // A null replacement throws before assignment, so the list never holds a null child and the
      // old operand stays in place.
      operands[index] = operand 
        ?? throw new ExpressionException(
          ExpressionExceptionType.NullOperandException, 
          Resources.NullOperand
        );
    }

    /// <summary>
    /// Null is rejected for every arity, but only multary operations grow; for unary, binary and
    /// ternary nodes a non-null operand is accepted and not stored, leaving the count unchanged.
    /// </summary>
    public void AddOperand(IOperand operand)
    {
      if (operand == null)
      {
        throw new ExpressionException(ExpressionExceptionType.NullOperandException, Resources.NullOperand);
      }

      if (Arity == OperandArity.Multary)
      {
        operands.Add(operand);
      }
    }

    /// <summary>
    /// Removes the child and shifts every later one down one index; the count is not checked
    /// against the arity.
    /// </summary>
    public void DeleteOperand(int index)
    {
      if ((index < 0) || (index >= operands.Count))
      {
        throw new ExpressionException(ExpressionExceptionType.IndexOutOfRangeException, string.Format(Globals.ErrorMessageFormatProvider, Resources.IndexOutOfRange, index, operands.Count));
      }

      operands.RemoveAt(index);
    }

    /// <summary>
    /// Builds the wrong-argument-type message for a one-argument call: it needs operands[0] to
    /// exist and Type to be a key of OperandTypesToOperandNames, otherwise the lookup or indexing
    /// throws instead.
    /// </summary>
    protected ExpressionException NewInvalidOperandTypeException(OperandResultType operandResultType)
    {
      string operationName = ExpressionFactory.OperandTypesToOperandNames[Type];
      // The format is filled in two passes: the operation name goes in first, and the resulting
      // string is then used as the format for the lowercased type names.
      string operationFormat = string.Format(Globals.InternalFormatProvider, RuleConsts.UnaryOperationFormat, operationName);

      // First type list comes from the caller's argument, the second from the current children's
      // ResultType values, both lowercased.
      string inappropriateArgumentsMessage = string.Format(Globals.InternalFormatProvider,
        operationFormat, operandResultType.ToString().ToLowerInvariant());

      string possibleArgumentsMessage = string.Format(Globals.InternalFormatProvider,
        operationFormat, operands[0].ResultType.ToString().ToLowerInvariant());

      string exceptionMessage = string.Format(Globals.ErrorMessageFormatProvider,
        Resources.OperationHasSomeInvalidArguments, operationName, inappropriateArgumentsMessage, 
        possibleArgumentsMessage);

      return new ExpressionException(ExpressionExceptionType.InvalidOperandTypeException, exceptionMessage);
    }

    /// <summary>
    /// Two-argument version of the same message; requires at least two operands.
    /// </summary>
    protected ExpressionException NewInvalidOperandTypeException(OperandResultType operand1ResultType, OperandResultType operand2ResultType)
    {
      string operationName = ExpressionFactory.OperandTypesToOperandNames[Type];
      string operationFormat = string.Format(Globals.InternalFormatProvider, RuleConsts.BinaryOperationFormat, operationName);

      string inappropriateArgumentsMessage = string.Format(Globals.InternalFormatProvider,
        operationFormat, operand1ResultType.ToString().ToLowerInvariant(), 
        operand2ResultType.ToString().ToLowerInvariant());

      string possibleArgumentsMessage = string.Format(Globals.InternalFormatProvider, operationFormat,
        operands[0].ResultType.ToString().ToLowerInvariant(), operands[1].ResultType.ToString().ToLowerInvariant());

      string exceptionMessage = string.Format(Globals.ErrorMessageFormatProvider,
        Resources.OperationHasSomeInvalidArguments, operationName, inappropriateArgumentsMessage, 
        possibleArgumentsMessage);

      return new ExpressionException(ExpressionExceptionType.InvalidOperandTypeException, exceptionMessage);
    }

    /// <summary>
    /// Three-argument version; reads operands[0] to operands[2], so the node must hold three
    /// children.
    /// </summary>
    protected ExpressionException NewInvalidOperandTypeException(OperandResultType operand1ResultType, OperandResultType operand2ResultType, OperandResultType operand3ResultType)
    {
      string operationName = ExpressionFactory.OperandTypesToOperandNames[Type];
      string operationFormat = string.Format(Globals.InternalFormatProvider, RuleConsts.TernaryOperationFormat, operationName);

      string inappropriateArgumentsMessage = string.Format(Globals.InternalFormatProvider, operationFormat,
        operand1ResultType.ToString().ToLowerInvariant(), operand2ResultType.ToString().ToLowerInvariant(),
        operand3ResultType.ToString().ToLowerInvariant());

      string possibleArgumentsMessage = string.Format(Globals.InternalFormatProvider, operationFormat,
        operands[0].ResultType.ToString().ToLowerInvariant(), operands[1].ResultType.ToString().ToLowerInvariant(),
        operands[2].ResultType.ToString().ToLowerInvariant());

      string exceptionMessage = string.Format(Globals.ErrorMessageFormatProvider, Resources.OperationHasSomeInvalidArguments,
        operationName, inappropriateArgumentsMessage, possibleArgumentsMessage);

      return new ExpressionException(ExpressionExceptionType.InvalidOperandTypeException, exceptionMessage);
    }

    /// <summary>
    /// Any-count version: all type names share a single placeholder, joined with ", ", for both the
    /// given list and the current children.
    /// </summary>
    protected ExpressionException NewInvalidOperandTypeException(IEnumerable<OperandResultType> operandResultTypes)
    {
      string operationName = ExpressionFactory.OperandTypesToOperandNames[Type];
      string operationFormat = string.Format(Globals.InternalFormatProvider, RuleConsts.MultaryOperationFormat, operationName);

      string inappropriateArgumentsMessage = string.Format(Globals.InternalFormatProvider, operationFormat,
        string.Join(", ", operandResultTypes.Select(x => x.ToString().ToLowerInvariant())));

      string possibleArgumentsMessage = string.Format(Globals.InternalFormatProvider, operationFormat,
        string.Join(", ", operands.Select(x => x.ResultType.ToString().ToLowerInvariant())));

      string exceptionMessage = string.Format(Globals.ErrorMessageFormatProvider, Resources.OperationHasSomeInvalidArguments,
        operationName, inappropriateArgumentsMessage, possibleArgumentsMessage);

      return new ExpressionException(ExpressionExceptionType.InvalidOperandTypeException, exceptionMessage);
    }

    /// <summary>
    /// Reports every operand unit through Unit.ToString, not only the ones that clash, together
    /// with the operation's name.
    /// </summary>
    private ExpressionException NewInconsistentUnitsException(IEnumerable<IUnit> units)
    {
      string operationName = ExpressionFactory.OperandTypesToOperandNames[Type];

      string exceptionMessage = string.Format(Globals.ErrorMessageFormatProvider,
        Resources.OperationHasInconsistentUnits, operationName, Units.Unit.ToString(units));

      return new ExpressionException(ExpressionExceptionType.InconsistentUnitsException, exceptionMessage);
    }
  }
  #endregion Operation

  /// <summary>
  /// Joins the text of all children into one string; its unit group in InitUnits does no unit
  /// checking.
  /// </summary>
  internal class MultaryScalarTextOperationConcat : MultaryScalarAbstractOperation
  {
    public MultaryScalarTextOperationConcat(IEnumerable<IOperand> operands)
      : base(OperandType.Concat, operands)
    {
    }

    /// <summary>
    /// Appends each child's value in list order with no separator, e.g. children "ab", "1" and "c"
    /// give "ab1c"; each child is read as IScalarOperand through GetTypedOperand.
    /// </summary>
    public override string GetValue()
    {
      var valueStringBuilder = new System.Text.StringBuilder();

      int operandCount = GetOperandCount();

      for (int i = 0; i < operandCount; i++)
      {
        IScalarOperand scalarOperand = GetTypedOperand<IScalarOperand>(i);
        valueStringBuilder.Append(scalarOperand.GetValue());
      }

      return valueStringBuilder.ToString();
    }

    /// <summary>
    /// Concatenated text has no unit conversion, so this overload always throws
    /// InvalidOperationException whatever unit is passed.
    /// </summary>
    public override string GetValue(IUnit unit)
    {
      throw new ExpressionException(
        ExpressionExceptionType.InvalidOperationException,
        string.Format(
          Globals.ErrorMessageFormatProvider,
          Resources.InvalidOperation,
          "BinaryScalarAbstractOperation", "GetValue"
        )
      );
    }

    /// <summary>
    /// Writes the children's formatted forms separated by ", " inside ConcatFormat, keeping list
    /// order.
    /// </summary>
    public override string ToFormattedString(OperandFormat format)
    {
      string commaSeparator = ", ";

      return string.Format(Globals.InternalFormatProvider, RuleConsts.ConcatFormat,
        string.Join(commaSeparator, operands.Select(x => x.ToFormattedString(format))));
    }
  }

  /// <summary>
  /// Comparisons below share one pattern: a culture-invariant string comparison first, replaced by
  /// a numeric one when UseNumericComparison is on and both texts parse as doubles.
  /// </summary>
  internal class BinaryBoolScalarRelationalOperationNotEqual : BinaryBoolScalarRelationalAbstractOperation
  {
    public BinaryBoolScalarRelationalOperationNotEqual(IOperand operand1, IOperand operand2) 
      : base(OperandType.NotEqual, operand1, operand2)
    {
    }

    /// <summary>
    /// True when the operands differ; in the numeric branch both sides are read again in
    /// operandsUnit, the common unit InitUnits chose, so values given in different but compatible
    /// units are compared after conversion.
    /// </summary>
    public override bool GetBoolValue()
    {
      string operand1StringValue = Operand1.GetValue();
      string operand2StringValue = Operand2.GetValue();

      // Text result is the fallback when either side is not a number or numeric comparison is off.
      bool result = string.Compare(operand1StringValue, operand2StringValue, System.StringComparison.InvariantCulture) != 0;

      if (UseNumericComparison && 
        ExpressionFactory.IsDouble(operand1StringValue) && 
        ExpressionFactory.IsDouble(operand2StringValue))
      {
        // Each operand is evaluated a second time here, with the shared unit, rather than reusing
        // the unit-less strings read above.
        double operand1Value = Operand1.GetDoubleValue(operandsUnit);
        double operand2Value = Operand2.GetDoubleValue(operandsUnit);

        result = operand1Value != operand2Value;
      }

      return result;
    }

    public override string ToFormattedString(OperandFormat format)
    {
      return string.Format(
        Globals.InternalFormatProvider, RuleConsts.NotEqualFormat,
        Operand1.ToFormattedString(format), Operand2.ToFormattedString(format)
      );
    }
  }

  internal class BinaryBoolScalarRelationalOperationEqual : BinaryBoolScalarRelationalAbstractOperation
  {
    public BinaryBoolScalarRelationalOperationEqual(IOperand operand1, IOperand operand2)
      : base(OperandType.Equal, operand1, operand2)
    {
    }

    /// <summary>
    /// Mirror of NotEqual: the result is true on a zero string comparison, or on exactly equal
    /// doubles in the numeric branch.
    /// </summary>
    public override bool GetBoolValue()
    {
      string operand1StringValue = Operand1.GetValue();
      string operand2StringValue = Operand2.GetValue();

      bool result = string.Compare(operand1StringValue, operand2StringValue, System.StringComparison.InvariantCulture) == 0;

      if (UseNumericComparison && 
        ExpressionFactory.IsDouble(operand1StringValue) && 
        ExpressionFactory.IsDouble(operand2StringValue))
      {
        double operand1Value = Operand1.GetDoubleValue(operandsUnit);
        double operand2Value = Operand2.GetDoubleValue(operandsUnit);

        result = operand1Value == operand2Value;
      }

      return result;
    }

    public override string ToFormattedString(OperandFormat format)
    {
      return string.Format(
        Globals.InternalFormatProvider, RuleConsts.EqualFormat, 
        Operand1.ToFormattedString(format), Operand2.ToFormattedString(format)
      );
    }
  }

  /// <summary>
  /// Logical negation of a single boolean child; its unit group in InitUnits skips unit checks.
  /// </summary>
  internal class UnaryBoolScalarLogicalOperationNot : UnaryBoolScalarLogicalAbstractOperation
  {
    public UnaryBoolScalarLogicalOperationNot(IOperand operand)
      : base(OperandType.Not, operand)
    {
    }

    /// <summary>
    /// The child is read through GetBoolValue, so it must produce a boolean.
    /// </summary>
    public override bool GetBoolValue()
    {
      return !Operand.GetBoolValue();
    }

    public override string ToFormattedString(OperandFormat format)
    {
      return string.Format(Globals.InternalFormatProvider, RuleConsts.NotFormat, Operand.ToFormattedString(format));
    }
  }

  /// <summary>
  /// Logical or over any number of boolean children, evaluated left to right.
  /// </summary>
  internal class MultaryBoolScalarLogicalOperationOr : MultaryBoolScalarLogicalAbstractOperation
  {
    public MultaryBoolScalarLogicalOperationOr(IEnumerable<IOperand> operands)
      : base(OperandType.Or, operands)
    {
    }

    /// <summary>
    /// Reads operand 0 first, which the multary constructor guarantees exists, then stops at the
    /// first true value; with children false, true, X the third child X is never evaluated.
    /// </summary>
    public override bool GetBoolValue()
    {
      var operand = GetTypedOperand<IBoolScalarOperand>(0);
      bool result = operand.GetBoolValue();

      int operandCount = GetOperandCount();

      for (int i = 1; i < operandCount; i++)
      {
        // The check runs before each later operand is read, so evaluation stops as soon as result
        // is true.
        if (result)
        {
          break;
        }

        operand = GetTypedOperand<IBoolScalarOperand>(i);
        result = result || operand.GetBoolValue();
      }
      
      return result;
    }

    /// <summary>
    /// The children are joined with the "or" operator string built from OperatorWithSpacesFormat
    /// and wrapped by MultaryOperationWithoutNameFormat, so no operation name is written.
    /// </summary>
    public override string ToFormattedString(OperandFormat format)
    {
      string operatorFormat = string.Format(Globals.InternalFormatProvider, RuleConsts.OperatorWithSpacesFormat, "or");

      return string.Format(Globals.InternalFormatProvider, RuleConsts.MultaryOperationWithoutNameFormat,
        string.Join(operatorFormat, operands.Select(x => x.ToFormattedString(format))));
    }
  }

  internal class BinaryBoolScalarRelationalOperationLessOrEqual : BinaryBoolScalarRelationalAbstractOperation
  {
    public BinaryBoolScalarRelationalOperationLessOrEqual(IOperand operand1, IOperand operand2)
      : base(OperandType.LessThanOrEqual, operand1, operand2)
    {
    }

    /// <summary>
    /// True when the first operand is not greater than the second; the string ordering is
    /// culture-invariant text order, not numeric.
    /// </summary>
    public override bool GetBoolValue()
    {
      string operand1StringValue = Operand1.GetValue();
      string operand2StringValue = Operand2.GetValue();

      // Without the numeric branch, "10" vs "9" compares as text and comes out less, because the
      // first characters '1' and '9' decide it.
      bool result = string.Compare(operand1StringValue, operand2StringValue, System.StringComparison.InvariantCulture) <= 0;

      if (UseNumericComparison && 
        ExpressionFactory.IsDouble(operand1StringValue) && 
        ExpressionFactory.IsDouble(operand2StringValue))
      {
        // When both texts are doubles the text result is overridden, so 10 <= 9 becomes false
        // after reading both in operandsUnit.
        double operand1Value = Operand1.GetDoubleValue(operandsUnit);
        double operand2Value = Operand2.GetDoubleValue(operandsUnit);

        result = operand1Value <= operand2Value;
      }

      return result;
    }

    public override string ToFormattedString(OperandFormat format)
    {
      return string.Format(
        Globals.InternalFormatProvider, RuleConsts.LessThanOrEqualFormat,
        Operand1.ToFormattedString(format), Operand2.ToFormattedString(format)
      );
    }
  }

  internal class BinaryBoolScalarRelationalOperationLess : BinaryBoolScalarRelationalAbstractOperation
  {
    public BinaryBoolScalarRelationalOperationLess(IOperand operand1, IOperand operand2) 
      : base(OperandType.LessThan, operand1, operand2)
    {
    }

    /// <summary>
    /// Strict form of the comparison above: text comparison below zero, or first double below
    /// second in the numeric branch.
    /// </summary>
    public override bool GetBoolValue()
    {
      string operand1StringValue = Operand1.GetValue();
      string operand2StringValue = Operand2.GetValue();

      bool result = string.Compare(operand1StringValue, operand2StringValue, System.StringComparison.InvariantCulture) < 0;

      if (UseNumericComparison && 
        ExpressionFactory.IsDouble(operand1StringValue) && 
        ExpressionFactory.IsDouble(operand2StringValue))
      {
        // Both sides are converted into the shared operandsUnit before the strict numeric
        // comparison.
        double operand1Value = Operand1.GetDoubleValue(operandsUnit);
        double operand2Value = Operand2.GetDoubleValue(operandsUnit);

        result = operand1Value < operand2Value;
      }

      return result;
    }

    public override string ToFormattedString(OperandFormat format)
    {
      return string.Format(
        Globals.InternalFormatProvider, RuleConsts.LessThanFormat,
        Operand1.ToFormattedString(format), Operand2.ToFormattedString(format)
      );
    }
  }
}
