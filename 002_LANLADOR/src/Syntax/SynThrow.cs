using System.IO;

namespace Syntax
{
	using Where = Where.Location;
	using XML = Utilities.Utility;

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
			XML.PrintWithIndent(outp, indent, "<SynThrow/>");
		}
	}
}
