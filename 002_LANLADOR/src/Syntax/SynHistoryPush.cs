/*
 * Leaf syntax node that stores a label built from a name and its location. It prints inline as nil
 * followed by a comment holding the quoted label.
 */
using System.IO;

namespace Syntax
{
	using Where = Where.Location;
	using Utility = Utilities.Utility;

	public class SynHistoryPush : SynExpr
	{
		public string Id;
		public SynHistoryPush(string Name, Where w) : base(w)
		{
			this.Id = Name + " " + w.ToString();
		}

		public override string PrettyPrintInline()
		{
			return "nil /* History Push: " + Utility.QuoteString(Id) + " */";
		}

		public override void RenderXML(TextWriter outp, int indent)
		{
			Utility.PrintWithIndent(outp, indent, "<SynHistoryPush where=\"" + Utility.XMLEscape(Id) + "\"/>");
		}
	}
}
