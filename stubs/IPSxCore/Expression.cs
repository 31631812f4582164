// Stands in for the product's missing core IPSxCore: its expression language (conditions, naming), as the
// designer's wizards write it: literals ("text", 12, 1.5, True, False), variables by their dotted names (Document.Type,
// Invoice.Number, Page.Index, System.ProjectName, a type's counter Batch.Counters[Mail]; Now), operators ! - * / + == != < <= > >= && || and parentheses, and the
// functions String(value[, format]), Equals(a, b[, ignoreCase]), Contains(text, part[, substitutions], ignoreCase),
// IsNullOrEmpty(value), Match(text, pattern), and the project's script functions as Function.<name>(…). "+" joins text when either side is text; a text literal holds any character but
// the quote (no escapes: the wizards put paths and typed values between quotes as they are).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using WPFLocalizeExtension.Engine;

namespace IPSxCore.Expression
{
    public partial class ExpressionBase
    {
        private Func<IDictionary<string, object>, bool, object> _compiled;
        private string _parsed;

        /// <summary>The project's script functions (public static methods) that expressions call as Function.&lt;name&gt;(…), by
        /// name ignoring case; the project's script compilation fills it.</summary>
        public static readonly IDictionary<string, System.Reflection.MethodInfo> ScriptFunctions = new Dictionary<string, System.Reflection.MethodInfo>(StringComparer.OrdinalIgnoreCase);

        /// <summary>The text did not parse; Error tells where and why.</summary>
        public bool HasError { get; private set; }
        public string Error { get; private set; }

        /// <summary>The string table's key of the message for an expression of this type that does not parse.</summary>
        protected virtual string InvalidKey { get { return "InvalidStringExpression"; } }

        /// <summary>Parses the text; false (and HasError, Error) when it is not a valid expression. An empty text is valid and gives no value.</summary>
        public bool Parse()
        {
            string text = (string)Expression ?? string.Empty;
            _parsed = text;
            try
            {
                _compiled = string.IsNullOrWhiteSpace(text) ? (v, s) => null : new Parser(text).ParseAll();
                HasError = false;
                Error = null;
            }
            catch (FormatException e)
            {
                _compiled = null;
                HasError = true;
                Error = e.Message;
            }
            return !HasError;
        }

        /// <summary>
        /// The expression's value with the given variables (looked up by name, ignoring case), converted to the expression's type.
        /// A variable the collection lacks is empty, or, when strict, an error. A text that does not parse is a UserException
        /// with the string table's message for its type.
        /// </summary>
        public object Evaluate(IDictionary<string, object> variables, bool strict)
        {
            if (_compiled == null || _parsed != ((string)Expression ?? string.Empty)) Parse();
            if (HasError) throw new UserException(Babl.GetString(InvalidKey) + ": " + Error);
            return Convert(_compiled(variables ?? new Dictionary<string, object>(), strict));
        }

        protected virtual object Convert(object value) { return value; }

        /// <summary>Whether the expression reads the variable (a text that does not parse reads none).</summary>
        public bool DependsOn(string variable)
        {
            var parser = new Parser((string)Expression ?? string.Empty);
            try { parser.ParseAll(); } catch (FormatException) { return false; }
            return variable != null && parser.Names.Contains(variable);
        }

        /// <summary>A copy of the expression (same type and text) that is edited apart from it.</summary>
        public object Clone() { return MemberwiseClone(); }

        internal static bool IsNumber(object v, out double d)
        {
            d = 0;
            if (v == null || v is bool || v is DateTime) return false;
            if (v is string) return double.TryParse((string)v, NumberStyles.Float, CultureInfo.InvariantCulture, out d);
            try { d = System.Convert.ToDouble(v, CultureInfo.InvariantCulture); return true; }
            catch (Exception e) when (e is InvalidCastException || e is FormatException) { return false; }
        }

        internal static string Text(object v)
        {
            if (v == null) return string.Empty;
            if (v is DateTime) return ((DateTime)v).ToString(CultureInfo.CurrentCulture);
            if (v is bool) return (bool)v ? "True" : "False";
            return System.Convert.ToString(v, CultureInfo.InvariantCulture);
        }

        internal static bool Truth(object v)
        {
            if (v is bool) return (bool)v;
            if (v == null) return false;
            double d;
            if (IsNumber(v, out d)) return d != 0;
            bool b;
            return bool.TryParse(Text(v), out b) && b;
        }

        /// <summary>Recursive descent over the text; each rule gives the function that computes its value.</summary>
        private sealed class Parser
        {
            private readonly string _s;
            private int _p;

            public Parser(string s) { _s = s; }

            public Func<IDictionary<string, object>, bool, object> ParseAll()
            {
                var e = Or();
                Skip();
                if (_p < _s.Length) throw Fail("Unexpected '" + _s[_p] + "'");
                return e;
            }

            private FormatException Fail(string what) { return new FormatException(what + " at position " + (_p + 1) + " of '" + _s + "'"); }

            private void Skip() { while (_p < _s.Length && char.IsWhiteSpace(_s[_p])) _p++; }

            private bool Take(string op)
            {
                Skip();
                if (string.CompareOrdinal(_s, _p, op, 0, op.Length) != 0) return false;
                // "<" is not the start of "<=", "!" not of "!="
                if (op.Length == 1 && _p + 1 < _s.Length && _s[_p + 1] == '=' && "<>!=".IndexOf(op[0]) >= 0) return false;
                _p += op.Length;
                return true;
            }

            private Func<IDictionary<string, object>, bool, object> Or()
            {
                var l = And();
                while (Take("||")) { var a = l; var b = And(); l = (v, s) => Truth(a(v, s)) || Truth(b(v, s)); }
                return l;
            }

            private Func<IDictionary<string, object>, bool, object> And()
            {
                var l = Comparison();
                while (Take("&&")) { var a = l; var b = Comparison(); l = (v, s) => Truth(a(v, s)) && Truth(b(v, s)); }
                return l;
            }

            private Func<IDictionary<string, object>, bool, object> Comparison()
            {
                var l = Additive();
                foreach (var op in new[] { "==", "!=", "<=", ">=", "<", ">" })
                {
                    if (!Take(op)) continue;
                    var a = l; var b = Additive();
                    return (v, s) =>
                    {
                        int c = Compare(a(v, s), b(v, s));
                        switch (op)
                        {
                            case "==": return c == 0;
                            case "!=": return c != 0;
                            case "<=": return c <= 0;
                            case ">=": return c >= 0;
                            case "<": return c < 0;
                            default: return c > 0;
                        }
                    };
                }
                return l;
            }

            private static int Compare(object x, object y)
            {
                double a, b;
                if (IsNumber(x, out a) && IsNumber(y, out b)) return a.CompareTo(b);
                if (x is bool || y is bool) return Truth(x).CompareTo(Truth(y));
                if (x is DateTime && y is DateTime) return ((DateTime)x).CompareTo((DateTime)y);
                return string.CompareOrdinal(Text(x), Text(y));
            }

            private Func<IDictionary<string, object>, bool, object> Additive()
            {
                var l = Multiplicative();
                while (true)
                {
                    var a = l;
                    if (Take("+"))
                    {
                        var b = Multiplicative();
                        l = (v, s) =>
                        {
                            object x = a(v, s), y = b(v, s);
                            double m, n;
                            if (!(x is string) && !(y is string) && IsNumber(x, out m) && IsNumber(y, out n)) return Number(m + n);
                            return Text(x) + Text(y);
                        };
                    }
                    else if (Take("-")) { var b = Multiplicative(); l = (v, s) => Number(Num(a(v, s)) - Num(b(v, s))); }
                    else return l;
                }
            }

            private Func<IDictionary<string, object>, bool, object> Multiplicative()
            {
                var l = Unary();
                while (true)
                {
                    var a = l;
                    if (Take("*")) { var b = Unary(); l = (v, s) => Number(Num(a(v, s)) * Num(b(v, s))); }
                    else if (Take("/")) { var b = Unary(); l = (v, s) => Number(Num(a(v, s)) / Num(b(v, s))); }
                    else return l;
                }
            }

            private static double Num(object v)
            {
                double d;
                if (IsNumber(v, out d)) return d;
                if (v == null || Text(v).Length == 0) return 0;
                throw new UserException("'" + Text(v) + "' is not a number");
            }

            private static object Number(double d) { return d == Math.Floor(d) && Math.Abs(d) < int.MaxValue ? (object)(int)d : d; }

            private Func<IDictionary<string, object>, bool, object> Unary()
            {
                if (Take("!")) { var a = Unary(); return (v, s) => !Truth(a(v, s)); }
                if (Take("-")) { var a = Unary(); return (v, s) => Number(-Num(a(v, s))); }
                return Primary();
            }

            private Func<IDictionary<string, object>, bool, object> Primary()
            {
                Skip();
                if (_p >= _s.Length) throw Fail("Missing operand");
                char c = _s[_p];
                if (c == '(')
                {
                    _p++;
                    var e = Or();
                    if (!Take(")")) throw Fail("Missing ')'");
                    return e;
                }
                if (c == '"') return Literal(ReadString());
                if (char.IsDigit(c))
                {
                    int start = _p;
                    while (_p < _s.Length && (char.IsDigit(_s[_p]) || _s[_p] == '.')) _p++;
                    double d;
                    if (!double.TryParse(_s.Substring(start, _p - start), NumberStyles.Float, CultureInfo.InvariantCulture, out d)) throw Fail("Invalid number");
                    return Literal(Number(d));
                }
                if (!char.IsLetter(c) && c != '_') throw Fail("Unexpected '" + c + "'");
                int from = _p;
                while (_p < _s.Length && (char.IsLetterOrDigit(_s[_p]) || _s[_p] == '_' || (_s[_p] == '.' && _p + 1 < _s.Length && (char.IsLetter(_s[_p + 1]) || _s[_p + 1] == '_')))) _p++;
                if (_p < _s.Length && _s[_p] == '[') _p = _s.IndexOf(']', _p) + 1;   // a type's counter: Batch.Counters[Mail]
                if (_p == 0) { _p = _s.Length; throw Fail("Missing ']'"); }
                string name = _s.Substring(from, _p - from);
                if (Take("(")) return Function(name);
                if (name.Equals("True", StringComparison.OrdinalIgnoreCase)) return Literal(true);
                if (name.Equals("False", StringComparison.OrdinalIgnoreCase)) return Literal(false);
                if (name.Equals("Now", StringComparison.OrdinalIgnoreCase)) return (v, s) => DateTime.Now;
                Names.Add(name);
                return (v, s) => Lookup(v, name, s);
            }
            /// <summary>The variables the text reads.</summary>
            public readonly HashSet<string> Names = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

            private static Func<IDictionary<string, object>, bool, object> Literal(object value) { return (v, s) => value; }

            private string ReadString()
            {
                var sb = new System.Text.StringBuilder();
                for (_p++; _p < _s.Length; _p++)
                {
                    if (_s[_p] == '"') { _p++; return sb.ToString(); }
                    sb.Append(_s[_p]);
                }
                throw Fail("Missing '\"'");
            }

            private static object Lookup(IDictionary<string, object> variables, string name, bool strict)
            {
                object value;
                if (variables.TryGetValue(name, out value)) return value;
                foreach (var pair in variables)
                    if (string.Equals(pair.Key, name, StringComparison.OrdinalIgnoreCase)) return pair.Value;
                if (strict) throw new UserException("Unknown variable '" + name + "'");
                return null;
            }

            private Func<IDictionary<string, object>, bool, object> Function(string name)
            {
                var args = new List<Func<IDictionary<string, object>, bool, object>>();
                if (!Take(")"))
                {
                    do args.Add(Or()); while (Take(","));
                    if (!Take(")")) throw Fail("Missing ')'");
                }
                Func<IDictionary<string, object>, bool, object[]> all = (v, s) => args.ConvertAll(a => a(v, s)).ToArray();
                int n = args.Count;
                switch (name.ToLowerInvariant())
                {
                    case "string":
                        if (n == 1) return (v, s) => Text(args[0](v, s));
                        if (n == 2) return (v, s) => Format(args[0](v, s), Text(args[1](v, s)));
                        break;
                    case "isnullorempty":
                        if (n == 1) return (v, s) => Text(args[0](v, s)).Length == 0;
                        break;
                    case "equals":
                        if (n == 2 || n == 3) return (v, s) => { var a = all(v, s); return string.Equals(Text(a[0]), Text(a[1]), n == 3 && Truth(a[2]) ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal); };
                        break;
                    case "contains":
                        if (n == 3 || n == 4) return (v, s) => { var a = all(v, s); return Contains(Text(a[0]), Text(a[1]), n == 4 ? (int)Num(a[2]) : 0, Truth(a[n - 1])); };
                        break;
                    case "match":
                        if (n == 2) return (v, s) => Regex.IsMatch(Text(args[0](v, s)), Text(args[1](v, s)));
                        break;
                    default:
                        string script = name.StartsWith("Function.", StringComparison.OrdinalIgnoreCase) ? name.Substring(9) : null;
                        if (script != null && ScriptFunctions.ContainsKey(script)) return (v, s) => CallScript(script, all(v, s));
                        throw Fail("Unknown function '" + name + "'");
                }
                throw Fail("Wrong number of arguments of " + name);
            }

            /// <summary>The script function's result for the arguments, each converted to its parameter's type.</summary>
            private static object CallScript(string name, object[] args)
            {
                System.Reflection.MethodInfo method;
                if (!ScriptFunctions.TryGetValue(name, out method)) throw new UserException("Unknown function 'Function." + name + "'");
                var parameters = method.GetParameters();
                if (parameters.Length != args.Length) throw new UserException("Wrong number of arguments of Function." + name);
                for (int i = 0; i < args.Length; i++)
                    if (args[i] != null && !parameters[i].ParameterType.IsInstanceOfType(args[i]))
                        args[i] = System.Convert.ChangeType(args[i], parameters[i].ParameterType, CultureInfo.InvariantCulture);
                try { return method.Invoke(null, args); }
                catch (System.Reflection.TargetInvocationException e) { throw new UserException(e.InnerException.Message, e.InnerException); }
            }

            private static string Format(object value, string format)
            {
                if (value is DateTime) return ((DateTime)value).ToString(format, CultureInfo.CurrentCulture);
                double d;
                if (IsNumber(value, out d)) return d.ToString(format, CultureInfo.CurrentCulture);
                return Text(value);
            }

            /// <summary>The part occurs in the text with at most <paramref name="substitutions"/> characters differing.</summary>
            private static bool Contains(string text, string part, int substitutions, bool ignoreCase)
            {
                if (ignoreCase) { text = text.ToUpperInvariant(); part = part.ToUpperInvariant(); }
                for (int i = 0; i + part.Length <= text.Length; i++)
                {
                    int diff = 0;
                    for (int j = 0; j < part.Length && diff <= substitutions; j++)
                        if (text[i + j] != part[j]) diff++;
                    if (diff <= substitutions) return true;
                }
                return false;
            }
        }
    }

    public partial class BooleanExpression
    {
        public BooleanExpression(string expression) { Expression = expression; }
        protected override string InvalidKey { get { return "InvalidBooleanExpression"; } }
        protected override object Convert(object value) { return Truth(value); }
    }

    public partial class IntegerExpression
    {
        protected override string InvalidKey { get { return "InvalidIntExpression"; } }
        protected override object Convert(object value) { double d; return IsNumber(value, out d) ? (int)d : 0; }
    }

    public partial class DateTimeExpression : ExpressionBase
    {
        protected override string InvalidKey { get { return "InvalidDateExpression"; } }
        protected override object Convert(object value)
        {
            DateTime d;
            return value is DateTime ? value : DateTime.TryParse(Text(value), CultureInfo.CurrentCulture, DateTimeStyles.None, out d) ? d : DateTime.MinValue;
        }
    }

    public partial class StringExpression
    {
        protected override object Convert(object value) { return Text(value); }
    }
}

namespace IPSxCore
{
    /// <summary>The data source criteria's string expression: the expression language's string expression.</summary>
    public partial class StringExpression : Expression.StringExpression
    {
        public StringExpression() { }
        public StringExpression(string expression) : base(expression) { }
    }

    /// <summary>Variables by name (ignoring case), as the expressions read them.</summary>
    public partial class VariableCollection : Dictionary<string, object>
    {
        public VariableCollection() : base(StringComparer.OrdinalIgnoreCase) { }
    }
}
