/*
 * Leaf syntax node for a string literal. Utility.QuoteString gives its inline form, and XML output
 * escapes the text as element content.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynString : SynExpr
	{
		public string Text;
		public SynString(string t, Where.Location w)
			: base(w)
		{
			this.Text = t;
		}

		public override string PrettyPrintInline()
		{
			return Utility.QuoteString(Text);
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			Utility.PrintWithIndent(outp, indent, "<SynString>" + Utility.XMLEscape(Text) + "</SynString>");
		}
	}
}
