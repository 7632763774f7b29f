using System.IO;

namespace Syntax
{
	using Where = Where.Location;
	using XML = Utilities.Utility;

	public class SynHistoryPush : SynExpr
	{
		public string Id;
		public SynHistoryPush(string Name, Where w) : base(w)
		{
			this.Id = Name + " " + w.ToString();
		}

		public override string PrettyPrintInline()
		{
			return "nil /* History Push: " + XML.QuoteString(Id) + " */";
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			XML.PrintWithIndent(outp, indent, "<SynHistoryPush where=\"" + XML.XMLEscape(Id) + "\"/>");
		}
	}
}
