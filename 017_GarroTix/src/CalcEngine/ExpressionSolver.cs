using System;
using System.Collections.Generic;
using System.Collections;
using System.Reflection;
using System.Globalization;


namespace CalcEngine
{
	public class FunctionDefinition
    {
		public int ParmMin, ParmMax;
        public CalcEngineFunction Function;
		public FunctionDefinition(int parmMin, int parmMax, CalcEngineFunction function)
        {
			ParmMin = parmMin;
			ParmMax = parmMax;
            Function = function;
        }
    }
	/// <summary>
	/// The base class for all expressions.
	/// </summary>
	public class Expression : IComparable<Expression>
	{
		internal Token _token;
		/// <summary>
		/// Conversions use the invariant culture so results do not depend on the user's regional
		/// settings.
		/// </summary>
		static CultureInfo _ci = CultureInfo.InvariantCulture;

		#region ** ctor
		/// <summary>
		/// Initializes a new instance of the <see cref="Expression"/> class.
		/// </summary>
		internal Expression()
		{
			// An identifier token has no literal value, so the base Evaluate rejects it; only
			// subclasses that override Evaluate can use this constructor.
			_token = new Token(null, TKID.ATOM, TKTYPE.IDENTIFIER);
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="Expression"/> class.
		/// </summary>
		/// <param name="value">
		/// Literal value.
		/// </param>
		internal Expression(object value)
		{
			_token = new Token(value, TKID.ATOM, TKTYPE.LITERAL);
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="Expression"/> class.
		/// </summary>
		/// <param name="tk">
		/// Token that defined the expression.
		/// </param>
		/// <remarks>
		/// If tk.Type is TKTYPE.LITERAL, then tk.ID defines the literal value type (TKID.INT or TKID.REAL,) 
		/// and tk.Value has the value as a string.
		/// </remarks>
		internal Expression(Token tk)
		{
			_token = tk;
		}
		#endregion

		#region ** object mode

		/// <summary>
		/// "Normal" evaluation function to evaluate the expression.
		/// </summary>
		/// <returns>
		/// The value of the expression.
		/// </returns>
		public virtual object Evaluate()
		{
			if (_token.Type != TKTYPE.LITERAL)
			{
				throw new ArgumentException("Bad expression.");
			}
			return _token.Value;
		}


		/// <summary>
		/// Optimizes an expression.
		/// </summary>
		/// <returns>
		/// An optimized expression.
		/// </returns>
		/// <remarks>
		/// If you are going to call the expression's Evaluate() function multiple times 
		/// and its value doesn't change, you should call Optimize() ONCE to calculate 
		/// the value of constant subexpressions that are known to be constant at
		/// compiling time. For example, the expression "(2 + 3) * x" has a constant 
		/// subexpression "2 + 3" that will always get evaluated to 5. Calling Optimize()
		/// once will replace the constant subexpression with its value, so future
		/// evaluations will be faster.
		/// </remarks>
		public virtual Expression Optimize()
		{
			return this;
		}
		#endregion

		#region ** implicit conversions

		/// <summary>
		/// Gets a string representation of the value computed by an expression.
		/// </summary>
		/// <param name="x">
		/// The expression to evaluate.
		/// </param>
		/// <returns>
		/// The string representation of the value computed by the expression.
		/// </returns>
		public static implicit operator string(Expression x)
		{
			object v = x.Evaluate();
			return v == null ? string.Empty : v.ToString();
		}

		/// <summary>
		/// Gets a double value representing the value computed by a expression.
		/// </summary>
		/// <param name="x">
		/// The expression to evaluate.
		/// </param>
		/// <returns>
		/// A double representing the value computed by the expression.
		/// </returns>
		public static implicit operator double(Expression x)
		{
			// get the value
			object v = x.Evaluate();

			// numbers
			if (v is double) return (double)v;

			// boolean
			if (v is bool) return ((bool)v) ? 1 : 0;
			// Dates become OLE Automation dates, counted in days from midnight 30 December 1899,
			// so noon on 1 January 1900 gives 2.5.
			if (v is DateTime) return ((DateTime)v).ToOADate();
			// Null counts as zero, so an empty operand acts as 0 in arithmetic.
			if (v == null) return 0;
			// Any other value goes through IConvertible with the invariant culture, so "1.5"
			// parses the same under every user locale. Values that cannot convert throw.
			return (double)Convert.ChangeType(v, typeof(double), _ci);

		}

		/// <summary>
		/// Gets a boolean representing the value computed by a expression.
		/// </summary>
		/// <param name="x">
		/// The expression to evaluate.
		/// </param>
		/// <returns>
		/// A boolean representing the value computed by the expression.
		/// </returns>
		public static implicit operator bool(Expression x)
		{
			// get the value
			object v = x.Evaluate();

			// booleans
			if (v is bool) return (bool)v;
			// Anything that is neither bool nor double goes through the double conversion, so the
			// string "0" is false and a non-numeric string throws.
			if (v == null) return false;

			// numbers
			if (v is double) return (((double)v) == 0) ? false : true;

			// expressions
			return ((double)x == 0) ? false : true;
		}

		/// <summary>
		/// Gets a DateTime value representing the value computed by a expression.
		/// </summary>
		/// <param name="x">
		/// The expression to evaluate.
		/// </param>
		/// <returns>
		/// A DateTime value representing the value computed by the expression.
		/// </returns>
		public static implicit operator DateTime(Expression x)
		{
			// get the value
			object v = x.Evaluate();

			// handle dates
			if (v is DateTime)
			{
				return (DateTime)v;
			}
			if (v is double)
			{
				return DateTime.FromOADate((double)x);
			}
			// Other values are converted with the invariant culture; strings must parse as dates
			// in that culture.
			return (DateTime)Convert.ChangeType(v, typeof(DateTime), _ci);
		}
		#endregion

		#region IComparable<Expression> Members


		/// <summary>
		/// Values that are null or not IComparable sort after comparable ones, and two of them
		/// compare equal. Comparing values of different types, such as a double with a string,
		/// throws from the value's own CompareTo.
		/// </summary>
		public int CompareTo(Expression other)
		{
			IComparable thisComp = this.Evaluate() as IComparable;
			IComparable thatComp = other.Evaluate() as IComparable;

			if (thisComp == null && thatComp == null)
				return 0;

			if (thatComp == null)
				return -1;

			if (thisComp == null)
				return +1;

			return thisComp.CompareTo(thatComp);
		}

		#endregion
	}

	// Unary expression (+x, -x).
	internal class UnaryExpression : Expression
	{
		Expression _expr;
		public UnaryExpression(Token tk, Expression expr)
		: base(tk)
		{
			_expr = expr;
		}
		public override object Evaluate()
		{
			switch (_token.ID)
			{
				case TKID.ADD:
					// The result is always a double, whatever the operand type.
					return +(double)_expr;
				case TKID.SUB:
					return -(double)_expr;
			}
			throw new ArgumentException("Bad expression.");
		}
		public override Expression Optimize()
		{
			// The operand is optimized first so nested constants such as -(-2) collapse all the
			// way down to one literal.
			_expr = _expr.Optimize();
			return _expr._token.Type == TKTYPE.LITERAL
				? new Expression(Evaluate())
				: this;
		}
	}

	// Function expression.
	internal class FunctionExpression : Expression
	{
		FunctionDefinition _fn;
		List<Expression> _parms;
		internal FunctionExpression()
		: base() { }
		public FunctionExpression(FunctionDefinition function, List<Expression> parms)
		{
			_fn = function;
			_parms = parms;
		}
		public override object Evaluate()
		{
			return _fn.Function(_parms);
		}
		public override Expression Optimize()
		{
			bool isConstant = true;
			if (_parms != null)
			{
				for (int i = 0; i < _parms.Count; i++)
				{
					Expression e = _parms[i].Optimize();
					_parms[i] = e;
					if (e._token.Type != TKTYPE.LITERAL)
					{
						isConstant = false;
					}
				}
			}
			// Folding calls the function once, here, and keeps that value for good, so a function
			// whose result changes between calls is frozen. A call with no arguments counts as
			// constant and is folded too. Optimized arguments replace the originals in the shared
			// list.
			return isConstant ? new Expression(Evaluate()) : this;
		}
	}
	// variable expression.
	internal class VariableExpression : Expression
	{
		Dictionary<string, object> _dct;
		string _name;
		public VariableExpression(Dictionary<string, object> dct, string name)
		{
			_dct = dct;
			_name = name;
		}
		public override object Evaluate()
		{
			// The value is read at every evaluation, so changes made to the dictionary after
			// parsing are seen. A name missing from the dictionary throws KeyNotFoundException.
			return _dct[_name];
		}
	}
	// binding expression.
	internal class BindingExpression : Expression
	{
		CalcEngine _ce;
		List<BindingInfo> _bindingPath;
		CultureInfo _ci;

		// ctor
		internal BindingExpression(CalcEngine engine, List<BindingInfo> bindingPath, CultureInfo ci)
		{
			_ce = engine;
			_bindingPath = bindingPath;
			_ci = ci;
		}

		// evaluation
		public override object Evaluate()
		{
			// DataContext is read again on every evaluation rather than captured when the
			// expression is built.
			return GetValue(_ce.DataContext);
		}
		private object GetValue(object obj)
		{
			// IgnoreCase lets binding names match properties regardless of case.
			const BindingFlags bf =
				BindingFlags.IgnoreCase |
				BindingFlags.Instance |
				BindingFlags.Static |
				BindingFlags.Public;

			foreach (BindingInfo bi in _bindingPath)
			{
				// initialize non-indexed properties
				if (bi.PropertyInfo == null)
				{
					// The property is cached from the runtime type seen on the first evaluation.
					// Later evaluations reuse it, so each step must see an object of the same type
					// every time.
					bi.PropertyInfo = obj.GetType().GetProperty(bi.Name, bf);
				}

				// get the value
				obj = bi.PropertyInfo.GetValue(obj, null);

				// handle indexed properties
				if (bi.Parms != null && bi.Parms.Count > 0)
				{
					if (bi.PropertyInfoItem == null)
					{
						// Indexers are looked up by the name Item, which is the name C# gives them
						// by default.
						bi.PropertyInfoItem = obj.GetType().GetProperty("Item", bf);
					}
					ParameterInfo[] pi = bi.PropertyInfoItem.GetIndexParameters();
					List<object> parms = new List<object>();
					// One argument is evaluated per indexer parameter, and each is converted to
					// that parameter's type. For example, "2" becomes the int 2 for a list index.
					// Extra arguments in Parms are ignored.
					for (int i = 0; i < pi.Length; i++)
					{
						object parm = bi.Parms[i].Evaluate();
						parm = Convert.ChangeType(parm, pi[i].ParameterType, _ci);
						parms.Add(parm);
					}

					// get the value
					obj = bi.PropertyInfoItem.GetValue(obj, parms.ToArray());
				}
			}
			return obj;
		}
	}
	// helper class for binding expressions
	internal class BindingInfo
	{
		string _member;
		PropertyInfo _pi;
		PropertyInfo _pix;
		List<Expression> _parms;

		// ctor
		public BindingInfo(string member, List<Expression> parms)
		{
			Name = member;
			Parms = parms;
		}

		// object model
		public string Name
		{
			get { return _member; }
			set { _member = value; }
		}
		public PropertyInfo PropertyInfo
		{
			get { return _pi; }
			set { _pi = value; }
		}
		public PropertyInfo PropertyInfoItem
		{
			get { return _pix; }
			set { _pix = value; }
		}
		public List<Expression> Parms
		{
			get { return _parms; }
			set { _parms = value; }
		}
	}
	// XObject expression.
	internal class XObjectExpression : Expression, IEnumerable
	{
		object _value;
		internal XObjectExpression(object value)
		{
			_value = value;
		}

		// returns the value of the object (if it has a value) or the object itself
		public override object Evaluate()
		{
			// Objects that implement IValueObject evaluate to their wrapped value rather than to
			// themselves.
			var vo = _value as IValueObject;
			if (vo != null)
			{
				return vo.GetValue();
			}

			return _value;
		}

		// enumeration
		public IEnumerator GetEnumerator()
		{
			var enumerable = _value as IEnumerable;

			return enumerable != null ? enumerable.GetEnumerator() : null;
		}
	}
}
