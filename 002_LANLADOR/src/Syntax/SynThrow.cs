/*
 * Leaf syntax node with nothing but its location; it prints inline as 'throw and renders as an
 * empty SynThrow element.
 */
using System.IO;

namespace Syntax
{
	using Where = Where.Location;
	using Utility = Utilities.Utility;

	public class SynThrow : SynExpr
	{
		public SynThrow(Where w)
			: base(w)
		{
		}

		public override string PrettyPrintInline()
		{
			return "'throw";
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			Utility.PrintWithIndent(outp, indent, "<SynThrow/>");
		}
	}
}
