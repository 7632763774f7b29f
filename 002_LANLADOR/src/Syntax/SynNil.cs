/*
 * Leaf syntax node with nothing but its location; it prints inline as 'nil and renders as an empty
 * SynNil element.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynNil : SynExpr
	{
		public SynNil(Where.Location w)
			: base(w)
		{
		}

		public override string PrettyPrintInline()
		{
			return "'nil";
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			Utility.PrintWithIndent(outp, indent, "<SynNil/>");
		}
	}
}
