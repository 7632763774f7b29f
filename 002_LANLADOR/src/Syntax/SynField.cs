/*
 * Syntax node for a named field taken from an expression. It prints as expr.name, and in XML it
 * renders as a SynField element with the name as an attribute around the child.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynField : SynExpr
	{
		public SynExpr Expr;
		public string Name;

		public SynField(SynExpr t, string n, Where.Location w)
			: base(w)
		{
			Expr = t;
			Name = n;
		}

		public override string PrettyPrintInline()
		{
			// SynCatch and SynFunction operands are wrapped in parentheses with a space before the
			// dot. A function operand f with Name n prints as (f) .n; other operands print as f.n.
			bool spacer = (Expr is SynCatch || Expr is SynFunction);
			return SyntacticToken.PrintTokenInline(Expr, (spacer ? "(" : ""), (spacer ? ") " : "") + "." + Utility.QuoteName(Name));
		}

		public override void PrettyPrint(TextWriter outp, int actualIndent, int effectiveIndent, bool HaveHanging, bool HaveNesting, string s1, string s2)
		{
			bool spacer = (Expr is SynCatch || Expr is SynFunction);
			SyntacticToken.PrintToken(outp, Expr, actualIndent, effectiveIndent, HaveHanging, HaveNesting, s1 + (spacer ? "(" : ""), (spacer ? ") " : "") + "." + Utility.QuoteName(Name) + s2);
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			// Name goes through XMLEscape before it is placed in the attribute.
			Utility.PrintWithIndent(outp, indent, "<SynField name=\"" + Utility.XMLEscape(Name) + "\">");
			Expr.RenderXML(outp, indent + 1);
			Utility.PrintWithIndent(outp, indent, "</SynField>");
		}
	}
}
