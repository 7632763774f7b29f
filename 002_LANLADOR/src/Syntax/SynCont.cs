using System.IO;

namespace Syntax
{
	using XML = Utilities.Utility;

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
			return SyntacticToken.PrintTokenInline(Expr, "'{" + (ArgName == null ? "" : XML.QuoteName(ArgName)) + "}: ", "");
		}

		public override void PrettyPrint(TextWriter outp, int actualIndent, int effectiveIndent, bool HaveHanging, bool HaveNesting, string s1, string s2)
		{
			SyntacticToken.PrintToken(outp, Expr, actualIndent, effectiveIndent, HaveHanging, HaveNesting, s1 + "'{" + (ArgName == null ? "" : XML.QuoteName(ArgName)) + "}: ", s2);
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			XML.PrintWithIndent(outp, indent, "<SynCont" + (ArgName == null ? "" : " arg=\"" + XML.XMLEscape(ArgName) + "\"") + (Name == null ? "" : " name=\"" + XML.XMLEscape(Name) + "\"") + ">");
			Expr.RenderXML(outp, indent + 1);
			XML.PrintWithIndent(outp, indent, "</SynCont>");
		}
	}
}
