/*
 * Leaf syntax node for an integer literal stored as a long. The inline form and the XML value
 * attribute both use the number's default ToString text.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynNumber : SynExpr
	{
		public long IntegerValue;
		public SynNumber(long n, Where.Location w)
			: base(w)
		{
			this.IntegerValue = n;
		}

		public override string PrettyPrintInline()
		{
			return IntegerValue.ToString();
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			Utility.PrintWithIndent(outp, indent, "<SynNumber value=\"" + IntegerValue.ToString() + "\"/>");
		}
	}
}
