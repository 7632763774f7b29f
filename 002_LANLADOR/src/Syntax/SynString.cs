using System.IO;

namespace Syntax
{
	using XML = Utilities.Utility;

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
			return XML.QuoteString(Text);
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			XML.PrintWithIndent(outp, indent, "<SynString>" + XML.XMLEscape(Text) + "</SynString>");
		}
	}
}
