/*
 * Syntax node for a function literal with an optional name, a list of argument names and a body.
 * FormatHeader builds the argument header that both pretty printers put before the body.
 * HasArgNameList picks between the brace and parenthesis forms there, and between the argname and
 * argnames attributes in XML.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynFunction : SynExpr
	{
		public string Name;
		public string[] ArgNames;
		public bool HasArgNameList;
		public SynExpr Expr;

		/// <summary>
		/// A single argument is stored as a one-element array with HasArgNameList false, so it
		/// prints as {x}: rather than (x): .
		/// </summary>
		public SynFunction(string name, string arg, SynExpr e, Where.Location w)
			: base(w)
		{
			this.Name = name;
			this.ArgNames = new string[] { arg };
			this.HasArgNameList = false;
			this.Expr = e;
		}
		public SynFunction(string name, string[] args, SynExpr e, Where.Location w)
			: base(w)
		{
			this.Name = name;
			this.ArgNames = args;
			this.HasArgNameList = true;
			this.Expr = e;
		}
		/// <summary>
		/// Passes an empty list with HasArgNameList true, so the header prints as (): .
		/// </summary>
		public SynFunction(string name, SynExpr e, Where.Location w)
			: this(name, new string[0], e, w) { }

		/// <summary>
		/// Each name goes through Utility.QuoteName, and the names are joined with comma-space.
		/// Names a and b give (a, b): when HasArgNameList is true and {a, b}: when it is false.
		/// </summary>
		private string FormatHeader()
		{
			string n = "";
			if (ArgNames.Length > 0)
			{
				n = Utility.QuoteName(ArgNames[0]);
				for (int I = 1; I < ArgNames.Length; I++)
				{
					n += ", " + Utility.QuoteName(ArgNames[I]);
				}
			}
			if (HasArgNameList)
			{
				return "(" + n + "): ";
			}
			return "{" + n + "}: ";
		}

		public override string PrettyPrintInline()
		{
			return SyntacticToken.PrintTokenInline(Expr, FormatHeader(), "");
		}

		public override void PrettyPrint(TextWriter outp, int actualIndent, int effectiveIndent, bool HaveHanging, bool HaveNesting, string s1, string s2)
		{
			SyntacticToken.PrintToken(outp, Expr, actualIndent, effectiveIndent, HaveHanging, HaveNesting, s1 + FormatHeader(), s2);
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			string n = "";
			for (int I = 0; I < ArgNames.Length; I++)
			{
				// Names are joined with single spaces, so a and b give argnames="a b"; an empty
				// list gives an empty attribute value.
				n += (I > 0 ? " " : "") + Utility.XMLEscape(ArgNames[I]);
			}
			Utility.PrintWithIndent(outp, indent, "<SynFunction " + (!HasArgNameList ? "argname" : "argnames") + "=\"" + n + "\"" + (Name == null ? "" : " name=\"" + Utility.XMLEscape(Name) + "\"") + ">");
			Expr.RenderXML(outp, indent + 1);
			Utility.PrintWithIndent(outp, indent, "</SynFunction>");
		}
	}
}
