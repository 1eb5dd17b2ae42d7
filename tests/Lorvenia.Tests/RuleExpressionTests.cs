using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Parser;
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

        [Fact]
        public void ResultExpressionIsParsedAndEvaluated()
        {
            var result = (IScalarOperand)parser.ParseResultExpression("max(2, 3 + 4 * 2) - abs(-1) / 2");

            Assert.Equal(10.5, result.GetDoubleValue());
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
