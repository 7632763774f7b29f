/*
 * Leaf syntax node with nothing but its location; it prints inline as '{} and renders as an empty
 * SynComplexResult element.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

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
			Utility.PrintWithIndent(outp, indent, "<SynComplexResult/>");
		}
	}
}
