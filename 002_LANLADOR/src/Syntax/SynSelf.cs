/*
 * Syntax node for 'self that records the frame it is defined in and the frame it is used from.
 * Printing shows the level gap between the two.
 */
using System.IO;

namespace Syntax
{
	using Utility = Utilities.Utility;

	public class SynSelf : SynExpr
	{
		public SynFrame DefiningFrame;
		public SynFrame UsingFrame;

		/// <summary>
		/// Both frames start out as the same frame, which gives a gap of zero.
		/// </summary>
		public SynSelf(SynFrame f, Where.Location w) : base(w) { 
			this.DefiningFrame = f;
			this.UsingFrame = f;
		}

		public override string PrettyPrintInline()
		{
			if (UsingFrame.FrameLevel == DefiningFrame.FrameLevel) {
				return "'self";
			} else {
				// UsingFrame level 3 and DefiningFrame level 1, for example, print as 'self[2].
				return "'self[" + (UsingFrame.FrameLevel - DefiningFrame.FrameLevel).ToString() + "]";
			}
		}

		public override void RenderXML(TextWriter outp, int indent) {
			Utility.PrintWithIndent(outp, indent, "<SynSelf deflevel=\"" + DefiningFrame.FrameLevel.ToString() + "\" uselevel=\"" + UsingFrame.FrameLevel.ToString() + "\"/>");
		}
	}
}
