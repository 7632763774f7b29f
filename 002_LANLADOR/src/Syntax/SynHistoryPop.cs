/*
 * Syntax node that wraps an expression and, when printed, puts a History Pop comment in front of
 * it. In XML the child is nested inside a SynHistoryPop element.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynHistoryPop : SynExpr
	{
		public SynExpr Expr;
		public SynHistoryPop(SynExpr t, Where.Location w)
			: base(w)
		{
			this.Expr = t;
		}

		public override string PrettyPrintInline()
		{
			return SyntacticToken.PrintTokenInline(Expr, "/* History Pop: */", "");
		}

		public override void PrettyPrint(TextWriter outp, int actualIndent, int effectiveIndent, bool HaveHanging, bool HaveNesting, string s1, string s2)
		{
			// The comment is padded with spaces and added to the prefix, and nesting is turned off
			// for the child.
			Expr.PrettyPrint(outp, actualIndent, effectiveIndent, HaveHanging, false, s1 + " /* History Pop: */ ", s2);
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			Utility.PrintWithIndent(outp, indent, "<SynHistoryPop>");
			Expr.RenderXML(outp, indent + 1);
			Utility.PrintWithIndent(outp, indent, "</SynHistoryPop>");
		}
	}
}
