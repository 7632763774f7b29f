/*
 * Syntax node that holds a name, an optional argument name and a body expression. Printing puts a
 * '{arg}: header before the body, and XML output records the argument and name as attributes.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynCont : SynExpr
	{
		public string Name;
		public string ArgName;
		public SynExpr Expr;

		public SynCont(string name, string arg, SynExpr e, Where.Location w)
			: base(w)
		{
			this.Name = name;
			this.ArgName = arg;
			this.Expr = e;
		}

		public override string PrettyPrintInline()
		{
			// A null ArgName gives the empty header '{}: , while ArgName x gives '{x}: with the
			// name taken from Utility.QuoteName.
			return SyntacticToken.PrintTokenInline(Expr, "'{" + (ArgName == null ? "" : Utility.QuoteName(ArgName)) + "}: ", "");
		}

		public override void PrettyPrint(TextWriter outp, int actualIndent, int effectiveIndent, bool HaveHanging, bool HaveNesting, string s1, string s2)
		{
			SyntacticToken.PrintToken(outp, Expr, actualIndent, effectiveIndent, HaveHanging, HaveNesting, s1 + "'{" + (ArgName == null ? "" : Utility.QuoteName(ArgName)) + "}: ", s2);
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			// Each attribute is written only when its field is non-null, so a node with neither
			// prints as a bare <SynCont>.
			Utility.PrintWithIndent(outp, indent, "<SynCont" + (ArgName == null ? "" : " arg=\"" + Utility.XMLEscape(ArgName) + "\"") + (Name == null ? "" : " name=\"" + Utility.XMLEscape(Name) + "\"") + ">");
			Expr.RenderXML(outp, indent + 1);
			Utility.PrintWithIndent(outp, indent, "</SynCont>");
		}
	}
}
