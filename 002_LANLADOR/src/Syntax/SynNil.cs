using System.IO;

namespace Syntax
{
	using XML = Utilities.Utility;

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
			XML.PrintWithIndent(outp, indent, "<SynNil/>");
		}
	}
}
