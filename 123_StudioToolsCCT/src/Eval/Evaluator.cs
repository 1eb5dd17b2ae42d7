using System;
using System.Collections.Generic;
using System.Globalization;

namespace Eval
{
    /// <summary>
    /// Parses an arithmetic expression (+ - * / ^, parentheses, unary sign, the functions exp, ln, log,
    /// sqrt and abs) and evaluates it with the values of its named constants.
    /// </summary>
    public class Evaluator
    {
        protected Dictionary<string, double> mConstants = new Dictionary<string, double>();
        private Node mRoot;

        /// <summary>
        /// Parses the expression and adds each name it uses to the constants (a name already there keeps
        /// its value). Returns false when the expression can't be parsed.
        /// </summary>
        protected bool GetConstants(string expression)
        {
            try
            {
                Parser parser = new Parser(expression);
                Node root = parser.ParseAll();
                foreach (string name in parser.Names)
                {
                    if (!mConstants.ContainsKey(name))
                        mConstants[name] = 0;
                }
                mRoot = root;
                return true;
            }
            catch (FormatException)
            {
                mRoot = null;
                return false;
            }
        }

        /// <summary>
        /// Evaluates the last parsed expression; a division by zero or a result that is not a number throws.
        /// </summary>
        protected double Evaluate()
        {
            if (mRoot == null)
                throw new InvalidOperationException("No expression parsed");
            double result = mRoot.Eval(mConstants);
            if (double.IsNaN(result))
                throw new ArithmeticException("The expression has no value");
            return result;
        }

        private abstract class Node
        {
            public abstract double Eval(Dictionary<string, double> constants);
        }

        private class NumberNode : Node
        {
            public double Value;
            public override double Eval(Dictionary<string, double> constants) { return Value; }
        }

        private class NameNode : Node
        {
            public string Name;
            public override double Eval(Dictionary<string, double> constants) { return constants[Name]; }
        }

        private class UnaryNode : Node
        {
            public string Op;
            public Node Arg;
            public override double Eval(Dictionary<string, double> constants)
            {
                double a = Arg.Eval(constants);
                switch (Op)
                {
                    case "-": return -a;
                    case "exp": return Math.Exp(a);
                    case "ln": return Math.Log(a);
                    case "log": return Math.Log10(a);
                    case "sqrt": return Math.Sqrt(a);
                    case "abs": return Math.Abs(a);
                }
                return a;
            }
        }

        private class BinaryNode : Node
        {
            public char Op;
            public Node Left, Right;
            public override double Eval(Dictionary<string, double> constants)
            {
                double a = Left.Eval(constants);
                double b = Right.Eval(constants);
                switch (Op)
                {
                    case '+': return a + b;
                    case '-': return a - b;
                    case '*': return a * b;
                    case '/':
                        if (b == 0)
                            throw new DivideByZeroException();
                        return a / b;
                    default: return Math.Pow(a, b);
                }
            }
        }

        private class Parser
        {
            private static readonly string[] Functions = { "exp", "ln", "log", "sqrt", "abs" };
            private readonly string mText;
            private int mPos;
            public readonly List<string> Names = new List<string>();

            public Parser(string text) { mText = text ?? string.Empty; }

            public Node ParseAll()
            {
                Node node = ParseSum();
                SkipBlanks();
                if (mPos < mText.Length)
                    throw new FormatException("Unexpected '" + mText[mPos] + "'");
                return node;
            }

            private void SkipBlanks()
            {
                while (mPos < mText.Length && char.IsWhiteSpace(mText[mPos])) mPos++;
            }

            private bool Take(char c)
            {
                SkipBlanks();
                if (mPos < mText.Length && mText[mPos] == c) { mPos++; return true; }
                return false;
            }

            private Node ParseSum()
            {
                Node left = ParseProduct();
                while (true)
                {
                    if (Take('+')) left = new BinaryNode { Op = '+', Left = left, Right = ParseProduct() };
                    else if (Take('-')) left = new BinaryNode { Op = '-', Left = left, Right = ParseProduct() };
                    else return left;
                }
            }

            private Node ParseProduct()
            {
                Node left = ParseUnary();
                while (true)
                {
                    if (Take('*')) left = new BinaryNode { Op = '*', Left = left, Right = ParseUnary() };
                    else if (Take('/')) left = new BinaryNode { Op = '/', Left = left, Right = ParseUnary() };
                    else return left;
                }
            }

            private Node ParseUnary()
            {
                if (Take('-')) return new UnaryNode { Op = "-", Arg = ParseUnary() };
                if (Take('+')) return ParseUnary();
                return ParsePower();
            }

            private Node ParsePower()
            {
                Node baseNode = ParsePrimary();
                if (Take('^'))
                    return new BinaryNode { Op = '^', Left = baseNode, Right = ParseUnary() };
                return baseNode;
            }

            private Node ParsePrimary()
            {
                SkipBlanks();
                if (Take('('))
                {
                    Node inner = ParseSum();
                    if (!Take(')')) throw new FormatException("')' expected");
                    return inner;
                }
                if (mPos >= mText.Length) throw new FormatException("Operand expected");
                int start = mPos;
                char c = mText[mPos];
                if (char.IsDigit(c) || c == '.')
                {
                    while (mPos < mText.Length && (char.IsDigit(mText[mPos]) || mText[mPos] == '.')) mPos++;
                    if (mPos < mText.Length && (mText[mPos] == 'e' || mText[mPos] == 'E'))
                    {
                        int mark = mPos++;
                        if (mPos < mText.Length && (mText[mPos] == '+' || mText[mPos] == '-')) mPos++;
                        if (mPos < mText.Length && char.IsDigit(mText[mPos]))
                            while (mPos < mText.Length && char.IsDigit(mText[mPos])) mPos++;
                        else
                            mPos = mark;
                    }
                    double value;
                    if (!double.TryParse(mText.Substring(start, mPos - start), NumberStyles.Float, CultureInfo.InvariantCulture, out value))
                        throw new FormatException("Bad number");
                    return new NumberNode { Value = value };
                }
                if (char.IsLetter(c) || c == '_')
                {
                    while (mPos < mText.Length && (char.IsLetterOrDigit(mText[mPos]) || mText[mPos] == '_')) mPos++;
                    string name = mText.Substring(start, mPos - start);
                    if (Array.IndexOf(Functions, name.ToLowerInvariant()) >= 0 && Take('('))
                    {
                        Node arg = ParseSum();
                        if (!Take(')')) throw new FormatException("')' expected");
                        return new UnaryNode { Op = name.ToLowerInvariant(), Arg = arg };
                    }
                    if (!Names.Contains(name)) Names.Add(name);
                    return new NameNode { Name = name };
                }
                throw new FormatException("Unexpected '" + c + "'");
            }
        }
    }
}
