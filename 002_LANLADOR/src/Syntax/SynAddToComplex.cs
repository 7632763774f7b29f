/*
 * Syntax node that wraps one expression. It prints as '{expr}, and in XML it renders as a
 * SynAddToComplexString element around the child.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynAddToComplex : SynExpr
	{
		public SynExpr Expr;
		public SynAddToComplex(SynExpr t, Where.Location w)
			: base(w)
		{
			this.Expr = t;
		}

		public override string PrettyPrintInline()
		{
			return SyntacticToken.PrintTokenInline(Expr, "'{", "}");
		}

		public override void PrettyPrint(TextWriter outp, int actualIndent, int effectiveIndent, bool HaveHanging, bool HaveNesting, string s1, string s2)
		{
			// The wrapper text is folded into the child's prefix and suffix, so it lands on the
			// child's own lines; nesting is turned off for the child.
			Expr.PrettyPrint(outp, actualIndent, effectiveIndent, HaveHanging, false, s1 + "'{", "}" + s2);
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			Utility.PrintWithIndent(outp, indent, "<SynAddToComplexString>");
			Expr.RenderXML(outp, indent + 1);
			Utility.PrintWithIndent(outp, indent, "</SynAddToComplexString>");
		}
	}
}
