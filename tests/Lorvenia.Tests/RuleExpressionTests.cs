using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Parser;
using Lorvenia.SettingConverter.Rules.Units;
using Lorvenia.SettingConverter.SettingFiles;
using Xunit;

namespace Lorvenia.Tests
{
    /// <summary>
    /// Rule expressions as the formula editor parses them, then evaluated.
    /// </summary>
    public class RuleExpressionTests
    {
        private readonly ExpressionParser parser = new ExpressionParser(new SettingFileManager());

        [Theory]
        [InlineData("max(2, 3 + 4 * 2) - abs(-1) / 2", 10.5)]
        [InlineData("toUnit(1500 [V], 1 [kV])", 1.5)]
        public void ResultExpressionIsParsedAndEvaluated(string expression, double expected)
        {
            var result = (IScalarOperand)parser.ParseResultExpression(expression);

            Assert.Equal(expected, result.GetDoubleValue(), 9);
        }

        [Theory]
        [InlineData("10 [kV] > 9000 [V] and !(1 == 2)", true)]
        [InlineData("9 > 10 || startsWith(\"P3U30\", \"P5\")", false)]
        [InlineData("testBit(5, 2) && hexToInt(\"1F\") == 31", true)]
        public void ConditionExpressionIsParsedAndEvaluated(string expression, bool expected)
        {
            var condition = (IBoolScalarOperand)parser.ParseConditionExpression(expression);

            Assert.Equal(expected, condition.GetBoolValue());
        }

        [Fact]
        public void MapEntryIsReadInAUnit()
        {
            var map = new MapValueOperand();
            map.Values["Pickup"] = "1500";
            var at = (IScalarOperand)ExpressionFactory.CreateBinaryOperation(OperandType.AtKey, map, ExpressionFactory.CreateValue("Pickup"));

            Assert.Equal("1500", at.GetValue(new Unit()));
        }

        [Theory]
        [InlineData("max(1, 2")]
        [InlineData("2 # 3")]
        public void MalformedExpressionIsRejected(string expression)
        {
            Assert.Throws<ExpressionException>(() => parser.ParseResultExpression(expression));
        }

        [Fact]
        public void ConditionMustBeBoolean()
        {
            var exception = Assert.Throws<ExpressionException>(() => parser.ParseConditionExpression("1 + 2"));

            Assert.Equal(ExpressionExceptionType.InvalidExpressionReturnTypeException, exception.Type);
        }
    }
}
