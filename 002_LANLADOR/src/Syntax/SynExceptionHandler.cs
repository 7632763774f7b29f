/*
 * Syntax node that either stands alone, when Expr is null, or follows another expression as the
 * suffix .'exceptionHandler. All three printing methods branch on whether Expr is null.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynExceptionHandler : SynExpr
	{
		public SynExpr Expr;

		public SynExceptionHandler(Where.Location w)
			: base(w)
		{
			this.Expr = null;
		}
		public SynExceptionHandler(SynExpr e, Where.Location w)
			: base(w)
		{
			this.Expr = e;
		}

		/// <summary>
		/// A null inline form from the child is passed on as null. SynCatch and SynFunction
		/// children are wrapped in parentheses, so a function child f prints as
		/// (f).'exceptionHandler, and other children print as f.'exceptionHandler.
		/// </summary>
		public override string PrettyPrintInline()
		{
			if (Expr == null)
			{
				return "'exceptionHandler";
			}
			string s = Expr.PrettyPrintInline();
			if (s == null)
			{
				return null;
			}
			else if (Expr is SynCatch || Expr is SynFunction)
			{
				return "(" + s + ").'exceptionHandler";
			}
			return s + ".'exceptionHandler";
		}

		public override void PrettyPrint(TextWriter outp, int actualIndent, int effectiveIndent, bool HaveHanging, bool HaveNesting, string s1, string s2)
		{
			if (Expr == null)
			{
				Utility.PrintWithIndent(outp, actualIndent, s1 + "'exceptionHandler" + s2);
			}
			else
			{
				// Applies the same parentheses rule as the inline form. Nesting is turned off for
				// the child, and the suffix is appended after the child's closing text.
				bool spacer = (Expr is SynCatch || Expr is SynFunction);
				Expr.PrettyPrint(outp, actualIndent, effectiveIndent, HaveHanging, false, s1 + (spacer ? "(" : ""), (spacer ? ")" : "") + ".'exceptionHandler" + s2);
			}
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			if (Expr == null)
			{
				// With no child, the element is self-closing and the method returns before writing
				// the open/close pair.
				Utility.PrintWithIndent(outp, indent, "<SynExceptionHandler/>");
				return;
			}
			Utility.PrintWithIndent(outp, indent, "<SynExceptionHandler>");
			Expr.RenderXML(outp, indent + 1);
			Utility.PrintWithIndent(outp, indent, "</SynExceptionHandler>");
		}
	}
}
