/*
 * Syntax node for a call: Expr1 is the callee, Expr2 the argument and Expr3 an optional further
 * argument. Printing chooses between three forms: a braced list {Expr2,Expr3}, a parenthesised
 * list of a tuple's members, or a single braced argument. XML output lists the children in order,
 * with a name attribute when Name is set.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynFnCall : SynExpr
	{
		public string Name;
		public SynExpr Expr1;
		public SynExpr Expr2;
		public SynExpr Expr3;

		public SynFnCall(string n, SynExpr e1, SynExpr e2, SynExpr e3, Where.Location w)
			: base(w)
		{
			this.Name = n;
			this.Expr1 = e1;
			this.Expr2 = e2;
			this.Expr3 = e3;
		}
		/// <summary>
		/// This constructor never leaves Expr3 null; it fills in a bare SynExceptionHandler at the
		/// same location. Nodes built here therefore always take the braced two-item branch when
		/// printed.
		/// </summary>
		public SynFnCall(string n, SynExpr e1, SynExpr e2, Where.Location w)
			: base(w)
		{
			this.Name = n;
			this.Expr1 = e1;
			this.Expr2 = e2;
			this.Expr3 = new SynExceptionHandler(w);
		}

		public override string PrettyPrintInline()
		{
			// Expr3 is checked first, so a tuple Expr2 is spread into parentheses only when Expr3
			// is null. That happens only through the five-argument constructor with a null third
			// expression.
			if (Expr3 != null)
			{
				return SyntacticToken.PrintTokenInline(Expr1, Utility.MakeArrayList(Expr2, Expr3), "", "{", ",", "}");
			}
			else if (Expr2 is SynTuple)
			{
				return SyntacticToken.PrintTokenInline(Expr1, Utility.MakeArrayList(((SynTuple)Expr2).Exprs), "", "(", ",", ")");
			}
			return SyntacticToken.PrintTokenInline(Expr1, Utility.MakeArrayList(Expr2), "", "{", ",", "}");
		}

		public override void PrettyPrint(TextWriter outp, int actualIndent, int effectiveIndent, bool HaveHanging, bool HaveNesting, string s1, string s2)
		{
			// A SynCatch or SynFunction callee is wrapped in parentheses, followed by a space, in
			// all three branches below.
			bool spacer = (Expr1 is SynCatch) || (Expr1 is SynFunction);
			if (Expr3 != null)
			{
				SyntacticToken.PrintToken(outp, Expr1, Utility.MakeArrayList(Expr2, Expr3), actualIndent, effectiveIndent, HaveHanging, HaveNesting, s1 + (spacer ? "(" : ""), (spacer ? ") " : "") + "{", ",", "}" + s2);
			}
			else if (Expr2 is SynTuple)
			{
				SyntacticToken.PrintToken(outp, Expr1, Utility.MakeArrayList(((SynTuple)Expr2).Exprs), actualIndent, effectiveIndent, HaveHanging, HaveNesting, s1 + (spacer ? "(" : ""), (spacer ? ") " : "") + "(", ",", ")" + s2);
			}
			else
			{
				SyntacticToken.PrintToken(outp, Expr1, Utility.MakeArrayList(Expr2), actualIndent, effectiveIndent, HaveHanging, HaveNesting, s1 + (spacer ? "(" : ""), (spacer ? ") " : "") + "{", ",", "}" + s2);
			}
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			if (Name != null)
			{
				Utility.PrintWithIndent(outp, indent, "<SynFnCall name=\"" + Utility.XMLEscape(Name) + "\">");
			}
			else
			{
				Utility.PrintWithIndent(outp, indent, "<SynFnCall>");
			}
			Expr1.RenderXML(outp, indent + 1);
			// Expr1 and Expr2 are rendered unconditionally, so both must be non-null; Expr3 is
			// written only when present.
			Expr2.RenderXML(outp, indent + 1);
			if (Expr3 != null)
			{
				Expr3.RenderXML(outp, indent + 1);
			}
			Utility.PrintWithIndent(outp, indent, "</SynFnCall>");
		}
	}
}
