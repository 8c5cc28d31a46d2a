// The calculation engine that ExpressionSolver.cs's expressions belong to: it turns a formula
// such as "=SUM(A1:A3)*2" into an Expression tree and evaluates it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace CalcEngine
{
	/// <summary>A function the engine calls with its unevaluated arguments.</summary>
	public delegate object CalcEngineFunction(List<Expression> parms);

	/// <summary>An outside object that evaluates to a value of its own rather than to itself.</summary>
	public interface IValueObject
	{
		/// <summary>
		/// Numbers calls this on each range item, so the item's own value is summed instead of the
		/// object itself.
		/// </summary>
		object GetValue();
	}

	/// <summary>Token kinds, lowest operator precedence first.</summary>
	internal enum TKTYPE { COMPARE, CONCAT, ADDSUB, MULDIV, POWER, GROUP, LITERAL, IDENTIFIER }

	/// <summary>
	/// END marks the end of the text, and ATOM covers numbers, strings and identifiers alike.
	/// </summary>
	internal enum TKID { GT, LT, GE, LE, EQ, NE, CONCAT, ADD, SUB, MUL, DIV, POWER, OPEN, CLOSE, COMMA, END, ATOM }

	/// <summary>
	/// Value is a double for a number, a string for a string literal or identifier, and a char for
	/// a one-character operator.
	/// </summary>
	internal class Token
	{
		public object Value;
		public TKID ID;
		public TKTYPE Type;
		public Token(object value, TKID id, TKTYPE type)
		{
			Value = value;
			ID = id;
			Type = type;
		}
	}

	// Binary expression (x + y, x & y, x < y...).
	internal class BinaryExpression : Expression
	{
		Expression _lft, _rgt;
		public BinaryExpression(Token tk, Expression lft, Expression rgt)
		: base(tk)
		{
			_lft = lft;
			_rgt = rgt;
		}
		/// <summary>
		/// Arithmetic casts both operands to double and concatenation casts them to string.
		/// Comparisons reduce CompareTo to a bool, and an ID with no case here throws
		/// ArgumentException.
		/// </summary>
		public override object Evaluate()
		{
			switch (_token.ID)
			{
				case TKID.CONCAT: return (string)_lft + (string)_rgt;
				case TKID.ADD: return (double)_lft + (double)_rgt;
				case TKID.SUB: return (double)_lft - (double)_rgt;
				case TKID.MUL: return (double)_lft * (double)_rgt;
				case TKID.DIV: return (double)_lft / (double)_rgt;
				case TKID.POWER: return Math.Pow((double)_lft, (double)_rgt);
				case TKID.EQ: return _lft.CompareTo(_rgt) == 0;
				case TKID.NE: return _lft.CompareTo(_rgt) != 0;
				case TKID.LT: return _lft.CompareTo(_rgt) < 0;
				case TKID.LE: return _lft.CompareTo(_rgt) <= 0;
				case TKID.GT: return _lft.CompareTo(_rgt) > 0;
				case TKID.GE: return _lft.CompareTo(_rgt) >= 0;
			}
			throw new ArgumentException("Bad expression.");
		}
		/// <summary>
		/// Children are folded first. When both are literal tokens, the node becomes one Expression
		/// holding the computed value, so "2*3" is stored as 6.0 and never evaluated again.
		/// </summary>
		public override Expression Optimize()
		{
			_lft = _lft.Optimize();
			_rgt = _rgt.Optimize();
			return _lft._token.Type == TKTYPE.LITERAL && _rgt._token.Type == TKTYPE.LITERAL
				? new Expression(Evaluate())
				: this;
		}
	}

	/// <summary>
	/// Parses and evaluates formulas: numbers, "strings", + - * / ^ &amp;, comparisons, parentheses,
	/// the registered functions, Variables, outside objects named by GetExternalObject (cells in a
	/// grid) and, last, property paths on DataContext.
	/// </summary>
	public class CalcEngine
	{
		/// <summary>
		/// Names match without regard to case, so "sum" and "SUM" find the same function.
		/// </summary>
		readonly Dictionary<string, FunctionDefinition> _fnTbl = new Dictionary<string, FunctionDefinition>(StringComparer.OrdinalIgnoreCase);
		readonly Dictionary<string, object> _vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
		/// <summary>
		/// Numbers are parsed in the invariant culture, so "1.5" reads as one and a half on any
		/// machine.
		/// </summary>
		readonly CultureInfo _ci = CultureInfo.InvariantCulture;
		/// <summary>
		/// The parse state shared by the parse methods: _tk is the current lookahead token and
		/// GetToken moves _ptr past it. Parse resets all three.
		/// </summary>
		string _expr;
		int _ptr;
		Token _tk;

		public CalcEngine()
		{
			// With no numeric arguments, SUM and COUNT give 0, AVERAGE gives 0/0 = NaN, MIN gives
			// double.MaxValue and MAX gives double.MinValue.
			RegisterFunction("SUM", 1, int.MaxValue, p => { double s = 0; foreach (double d in Numbers(p)) s += d; return s; });
			RegisterFunction("AVERAGE", 1, int.MaxValue, p => { double s = 0; int n = 0; foreach (double d in Numbers(p)) { s += d; n++; } return s / n; });
			RegisterFunction("MIN", 1, int.MaxValue, p => { double m = double.MaxValue; foreach (double d in Numbers(p)) m = Math.Min(m, d); return m; });
			RegisterFunction("MAX", 1, int.MaxValue, p => { double m = double.MinValue; foreach (double d in Numbers(p)) m = Math.Max(m, d); return m; });
			RegisterFunction("COUNT", 1, int.MaxValue, p => { double n = 0; foreach (double d in Numbers(p)) n++; return n; });
			RegisterFunction("ABS", 1, 1, p => Math.Abs((double)p[0]));
			// The digit count is truncated to int, and midpoints round away from zero, so
			// ROUND(2.5,0) is 3.
			RegisterFunction("ROUND", 2, 2, p => Math.Round((double)p[0], (int)(double)p[1], MidpointRounding.AwayFromZero));
			// Only the chosen branch is evaluated. With no third argument, a false condition
			// returns false.
			RegisterFunction("IF", 2, 3, p => (bool)p[0] ? p[1].Evaluate() : (p.Count > 2 ? p[2].Evaluate() : (object)false));
		}

		/// <summary>The object whose properties unknown identifiers are read from.</summary>
		public object DataContext { get; set; }

		/// <summary>
		/// This is the live dictionary. A name must already be in it when a formula is parsed to be
		/// read as a variable.
		/// </summary>
		public Dictionary<string, object> Variables { get { return _vars; } }

		public Dictionary<string, FunctionDefinition> Functions { get { return _fnTbl; } }

		public void RegisterFunction(string functionName, int parmMin, int parmMax, CalcEngineFunction fn)
		{
			// Registering an existing name, in any case, replaces the earlier definition.
			_fnTbl[functionName] = new FunctionDefinition(parmMin, parmMax, fn);
		}

		/// <summary>An outside object for an identifier (such as a cell address), or null.</summary>
		public virtual object GetExternalObject(string identifier)
		{
			// Returning null sends the identifier on to DataContext. A subclass overrides this to
			// supply cells or ranges.
			return null;
		}

		/// <summary>Parses a formula; a leading "=" is allowed, as in a spreadsheet cell.</summary>
		public Expression Parse(string expression)
		{
			_expr = expression.Trim();
			_ptr = _expr.StartsWith("=") ? 1 : 0;
			GetToken();
			// After the whole formula is read the current token must be END, so "1 2" throws.
			Expression x = ParseCompare();
			if (_tk.ID != TKID.END) throw new ArgumentException("Unexpected token in " + expression);
			return x;
		}

		public object Evaluate(string expression)
		{
			return Parse(expression).Evaluate();
		}

		// Argument values with ranges opened up; values that are not numbers are left out.
		static IEnumerable<double> Numbers(List<Expression> parms)
		{
			foreach (Expression x in parms)
			{
				// An argument that is not enumerable is cast directly to double. A range is walked
				// item by item.
				IEnumerator items = x is IEnumerable ? ((IEnumerable)x).GetEnumerator() : null;
				if (items == null)
				{
					yield return (double)x;
					continue;
				}
				while (items.MoveNext())
				{
					object v = items.Current is IValueObject ? ((IValueObject)items.Current).GetValue() : items.Current;
					double d;
					// Other convertible values are parsed as invariant text, so the string "12"
					// counts as 12. Text like "abc", bools and nulls are skipped.
					if (v is double) yield return (double)v;
					else if (v is IConvertible && !(v is bool) && double.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, out d)) yield return d;
				}
			}
		}

		#region ** parser

		Expression ParseCompare()
		{
			// This is the lowest level, and comparisons chain left to right: "1<2<3" compares the
			// bool from 1<2 with 3.
			Expression x = ParseBinary(TKTYPE.CONCAT);
			while (_tk.Type == TKTYPE.COMPARE)
			{
				Token op = _tk;
				GetToken();
				x = new BinaryExpression(op, x, ParseBinary(TKTYPE.CONCAT));
			}
			return x;
		}

		// One precedence level: operands of the next level joined by this level's operators.
		Expression ParseBinary(TKTYPE level)
		{
			// Recursion follows TKTYPE order, CONCAT then ADDSUB then MULDIV then POWER. Each loop
			// joins to the left, so "2^3^2" is (2^3)^2 = 64.
			Expression x = level == TKTYPE.POWER ? ParseUnary() : ParseBinary(level + 1);
			while (_tk.Type == level)
			{
				Token op = _tk;
				GetToken();
				Expression y = level == TKTYPE.POWER ? ParseUnary() : ParseBinary(level + 1);
				x = new BinaryExpression(op, x, y);
			}
			return x;
		}

		Expression ParseUnary()
		{
			// A sign binds tighter than ^, so "-2^2" is (-2)^2 = 4.
			if (_tk.ID == TKID.ADD || _tk.ID == TKID.SUB)
			{
				Token op = _tk;
				GetToken();
				return new UnaryExpression(op, ParseUnary());
			}
			return ParseAtom();
		}

		Expression ParseAtom()
		{
			Token tk = _tk;
			if (tk.Type == TKTYPE.LITERAL)
			{
				GetToken();
				return new Expression(tk);
			}
			if (tk.ID == TKID.OPEN)
			{
				GetToken();
				Expression x = ParseCompare();
				if (_tk.ID != TKID.CLOSE) throw new ArgumentException("Missing ')' in " + _expr);
				GetToken();
				return x;
			}
			if (tk.Type != TKTYPE.IDENTIFIER) throw new ArgumentException("Unexpected token in " + _expr);
			string id = (string)tk.Value;
			GetToken();
			// An identifier is resolved in this order: a call if "(" follows, then a variable,
			// then an outside object, then a dotted path on DataContext. If none applies, it
			// throws.
			if (_tk.ID == TKID.OPEN) return ParseFunction(id);
			if (_vars.ContainsKey(id)) return new VariableExpression(_vars, id);
			object xo = GetExternalObject(id);
			if (xo != null) return new XObjectExpression(xo);
			if (DataContext != null)
			{
				var path = new List<BindingInfo>();
				foreach (string member in id.Split('.')) path.Add(new BindingInfo(member, null));
				return new BindingExpression(this, path, _ci);
			}
			throw new ArgumentException("Unknown identifier '" + id + "'.");
		}

		Expression ParseFunction(string name)
		{
			FunctionDefinition fn;
			// The name is checked before its arguments are read. An empty "()" gives zero
			// arguments, so "ABS()" fails the count check below.
			if (!_fnTbl.TryGetValue(name, out fn)) throw new ArgumentException("Unknown function '" + name + "'.");
			var parms = new List<Expression>();
			GetToken();
			if (_tk.ID != TKID.CLOSE)
			{
				parms.Add(ParseCompare());
				while (_tk.ID == TKID.COMMA)
				{
					GetToken();
					parms.Add(ParseCompare());
				}
			}
			if (_tk.ID != TKID.CLOSE) throw new ArgumentException("Missing ')' after arguments of " + name);
			GetToken();
			if (parms.Count < fn.ParmMin || parms.Count > fn.ParmMax) throw new ArgumentException("Wrong number of arguments for " + name);
			return new FunctionExpression(fn, parms);
		}

		void GetToken()
		{
			while (_ptr < _expr.Length && char.IsWhiteSpace(_expr[_ptr])) _ptr++;
			if (_ptr >= _expr.Length)
			{
				_tk = new Token(null, TKID.END, TKTYPE.GROUP);
				return;
			}
			char c = _expr[_ptr];
			// Two-character operators are tried first, so "<=" is not split into "<" and "=".
			string two = _ptr + 1 < _expr.Length ? _expr.Substring(_ptr, 2) : "";
			if (two == "<=" || two == ">=" || two == "<>")
			{
				_ptr += 2;
				_tk = new Token(two, two == "<=" ? TKID.LE : two == ">=" ? TKID.GE : TKID.NE, TKTYPE.COMPARE);
				return;
			}
			// The index into this string picks from the two parallel arrays below: '*' is at 6,
			// giving MUL and MULDIV.
			int op = "<>=&+-*/^(),".IndexOf(c);
			if (op >= 0)
			{
				_ptr++;
				TKID[] ids = { TKID.LT, TKID.GT, TKID.EQ, TKID.CONCAT, TKID.ADD, TKID.SUB, TKID.MUL, TKID.DIV, TKID.POWER, TKID.OPEN, TKID.CLOSE, TKID.COMMA };
				TKTYPE[] types = { TKTYPE.COMPARE, TKTYPE.COMPARE, TKTYPE.COMPARE, TKTYPE.CONCAT, TKTYPE.ADDSUB, TKTYPE.ADDSUB, TKTYPE.MULDIV, TKTYPE.MULDIV, TKTYPE.POWER, TKTYPE.GROUP, TKTYPE.GROUP, TKTYPE.GROUP };
				_tk = new Token(c, ids[op], types[op]);
				return;
			}
			int start = _ptr;
			if (c == '"')
			{
				var sb = new StringBuilder();
				for (_ptr++; ; _ptr++)
				{
					if (_ptr >= _expr.Length) throw new ArgumentException("Unterminated string in " + _expr);
					if (_expr[_ptr] == '"')
					{
						// A doubled quote inside a string stands for one quote, so "say ""hi"""
						// reads as say "hi".
						if (_ptr + 1 < _expr.Length && _expr[_ptr + 1] == '"') _ptr++;
						else break;
					}
					sb.Append(_expr[_ptr]);
				}
				_ptr++;
				_tk = new Token(sb.ToString(), TKID.ATOM, TKTYPE.LITERAL);
				return;
			}
			// A sign is never part of a number, since ParseUnary handles it. "1.5e3" reads as
			// 1500, while "1.2.3" makes double.Parse throw FormatException.
			if (char.IsDigit(c) || c == '.')
			{
				while (_ptr < _expr.Length && (char.IsDigit(_expr[_ptr]) || _expr[_ptr] == '.')) _ptr++;
				if (_ptr < _expr.Length && (_expr[_ptr] == 'e' || _expr[_ptr] == 'E'))
				{
					_ptr++;
					if (_ptr < _expr.Length && (_expr[_ptr] == '+' || _expr[_ptr] == '-')) _ptr++;
					while (_ptr < _expr.Length && char.IsDigit(_expr[_ptr])) _ptr++;
				}
				_tk = new Token(double.Parse(_expr.Substring(start, _ptr - start), _ci), TKID.ATOM, TKTYPE.LITERAL);
				return;
			}
			// Because '$', '.' and ':' continue an identifier, "$A$1:B3" and "Customer.Name" each
			// arrive as one token.
			if (char.IsLetter(c) || c == '_' || c == '$')
			{
				// Cell ranges (A1:B3) and property paths (Customer.Name) are single identifiers.
				while (_ptr < _expr.Length && (char.IsLetterOrDigit(_expr[_ptr]) || "_$.:".IndexOf(_expr[_ptr]) >= 0)) _ptr++;
				_tk = new Token(_expr.Substring(start, _ptr - start), TKID.ATOM, TKTYPE.IDENTIFIER);
				return;
			}
			// Any other character, such as '%', ends parsing with this error.
			throw new ArgumentException("Unexpected character '" + c + "' in " + _expr);
		}

		#endregion
	}
}
