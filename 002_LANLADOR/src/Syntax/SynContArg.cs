/*
 * Leaf syntax node with nothing but its location; it prints inline as 'contArg and renders as an
 * empty ContArg element.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynContArg : SynExpr
	{
		public SynContArg(Where.Location w)
			: base(w)
		{
		}

		public override string PrettyPrintInline()
		{
			return "'contArg";
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			Utility.PrintWithIndent(outp, indent, "<ContArg/>");
		}
	}
}
