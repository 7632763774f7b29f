/*
 * Source position made of a name plus a start and end line. ToString gives compact labels, and the
 * static Error methods write messages to the console and count them in the shared ErrorCount.
 */
using System;

namespace Where
{
	using Out = System.Console;

	public class Location
	{
		public string SourceName;
		public int LineCount;
		public int EndLineCount;

		public Location(string s, int lc0, int lc1)
		{
			SourceName = s;
			LineCount = lc0;
			EndLineCount = lc1;
		}
		public Location(string s, int lc)
			: this(s, lc, lc) { }
		public Location()
			: this("", 0, 0) { }

		public override string ToString()
		{
			if (SourceName == "")
			{
				return "@???";
			}
			if (LineCount == EndLineCount)
			{
				return "@" + SourceName + ":" + LineCount.ToString();
			}
			return "@" + SourceName + ":" + LineCount.ToString() + "-" + EndLineCount.ToString();
		}

		public static int ErrorCount = 0;

		public static void Error(string msg)
		{
			Error(msg, null, null);
		}
		public static void Error(string msg, Location w)
		{
			Error(msg, w, null);
		}
		public static void Error(string msg, Location w1, Location w2)
		{
			if (w1 != null && w1.LineCount != 0)
			{
				Out.Write("{0} line {1}", w1.SourceName, w1.LineCount);
				if (w2 != null && w2.EndLineCount != 0)
				{
					if (w1.SourceName != w2.SourceName)
					{
						Out.Write(" - {0} line {1}", w2.SourceName, w2.EndLineCount);
					}
					else if (w1.LineCount != w2.EndLineCount)
					{
						Out.Write(" - line {0}", w2.EndLineCount);
					}
				}
				Out.Write(": ");
			}
			else if (w2 != null && w2.LineCount != 0)
			{
				Out.Write("{0} line {1}: ", w2.SourceName, w2.LineCount);
			}
			Out.WriteLine(msg);
			ErrorCount++;
		}
	}
}
