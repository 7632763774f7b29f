using System.IO;

namespace Syntax
{
	using XML = Utilities.Utility;

	public class SynComplexResult : SynExpr
	{
		public SynComplexResult(Where.Location w)
			: base(w)
		{
		}

		public override string PrettyPrintInline()
		{
			return "'{}";
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			XML.PrintWithIndent(outp, indent, "<SynComplexResult/>");
		}
	}
}
