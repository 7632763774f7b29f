/*
 * Provides a backtracking pattern matcher over text read on demand. MatchingInput keeps a window
 * of the input in Buffer: Offset is the absolute position of Buffer's first character and Position
 * the absolute read point. Patterns read through Substring, which pulls more text in chunks.
 * Patterns are built with static factories, indexers and the &, | and unary operators, then
 * applied with ^. That runs ApplyTo, which marks the start so the buffer keeps it, uses SafeMatch
 * to restore the position on failure, and on success stores the matched text in AllMatched.
 */
using System.Collections;

namespace PatternMatching {
	/// <summary>
	/// Records a position of one input so it can be restored; while registered in Backups it also
	/// keeps GetInputTo from dropping text from there on.
	/// </summary>
	public class SavedPos {
		public MatchingInput associatedInput;
		public int Pos;

		public SavedPos(MatchingInput m)
		{
			associatedInput = m;
			Pos = m.Pos;
		}

		public void Revert()
		{
			associatedInput.Pos = Pos;
		}
	}

	public class MatchingInput {
		const int ReadSize = 8192;

		System.IO.TextReader inputData;
		string Buffer;
		int Position;
		int Offset;

		public string AllMatched;
		public Hashtable Saves;
		ArrayList Backups;

		public MatchingInput(System.IO.TextReader s) : this("")
		{
			inputData = s;
		}

		public MatchingInput(string s)
		{
			inputData = null;
			Buffer = s;
			Position = 0;
			Offset = 0;
			AllMatched = "";
			Saves = new Hashtable();
			Backups = new ArrayList();
		}

		/// <summary>
		/// A position before Offset is clamped to Offset, because text before it has been dropped
		/// from the buffer.
		/// </summary>
		public int Pos
		{
			get
			{
				return Position;
			}
			set
			{
				if (value < Offset)
					Position = Offset;
				else
					Position = value;
			}
		}

		/// <summary>
		/// Reads a saved capture by name; an unknown name gives the empty string, so callers can
		/// compare without checking.
		/// </summary>
		public string this[string key] {
			get {
				if (Saves.Contains(key))
					return (string)Saves[key];
				return "";
			}
		}

		public SavedPos MarkPos()
		{
			SavedPos backup = new SavedPos(this);
			Backups.Add(backup);
			return backup;
		}

		/// <summary>
		/// Removes the mark by reference; once no mark precedes the current position, later reads
		/// may drop that text.
		/// </summary>
		public void RemovePos(SavedPos m)
		{
			for (int i = 0; i < Backups.Count; i++)
				if (m == (SavedPos)Backups[i]) {
					Backups.RemoveAt(i);
					break;
				}
		}

		/// <summary>
		/// Reads 8192-character chunks until the buffer reaches newPos or the reader runs dry, then
		/// returns newPos or the buffer's end, whichever is smaller. Before each append, text
		/// before the older of Position and every mark is dropped: with Offset 0 and the oldest at
		/// 9000, the first 9000 characters go and Offset becomes 9000. A zero-length read clears
		/// inputData, so no further reads are tried.
		/// </summary>
		public int GetInputTo(int newPos)
		{
			int oldestBackup = Position;
			foreach (object s in Backups)
				if (((SavedPos)s).Pos < oldestBackup)
					oldestBackup = ((SavedPos)s).Pos;

			while (inputData != null && newPos > Offset+Buffer.Length) {
				char[] chunk = new char[ReadSize];
				int actual = inputData.Read(chunk, 0, ReadSize);
				if (actual == 0) {
					inputData = null;
					break;
				}
				if (Offset < oldestBackup) {
					Buffer = Buffer.Substring(oldestBackup - Offset);
					Offset = oldestBackup;
				}
				Buffer += new string(chunk, 0, actual);
			}
			if (newPos <= Offset+Buffer.Length)
				return newPos;
			return Offset+Buffer.Length;
		}

		/// <summary>
		/// Returns up to length characters from startOffset, clamped to Offset; near the end of
		/// input the result is shorter, which is how the character patterns fail there.
		/// </summary>
		public string Substring(int startOffset, int length)
		{
			int start = startOffset;
			int size = length;
			if (start < Offset)
				start = Offset;
			if (start+size > Offset+Buffer.Length)
				size = GetInputTo(start+size) - start;
			return Buffer.Substring(start - Offset, size);
		}

		/// <summary>
		/// Reads all remaining input, then returns everything from startOffset to the end.
		/// </summary>
		public string Substring(int startOffset)
		{
			int start = startOffset;
			int end = Position + Buffer.Length;

			if (start < Offset)
				start = Offset;

			while (inputData != null)
				end = GetInputTo(end+ReadSize);

			return Buffer.Substring(start - Offset);
		}
	}

	public abstract class Pattern {
		public abstract bool Match(MatchingInput m);

		protected Pattern() {}

		/// <summary>
		/// p[n] repeats at least n times with no upper limit, and p[n, m] between n and m times.
		/// </summary>
		public Pattern this[int fromCount]
		{
			get
			{
				return new RepPattern(this, fromCount, int.MaxValue);
			}
		}

		public Pattern this[int fromCount, int toCount]
		{
			get
			{
				return new RepPattern(this, fromCount, toCount);
			}
		}

		/// <summary>
		/// Restores the position when the match fails, so a failed alternative or repetition leaves
		/// the input where it was.
		/// </summary>
		public bool SafeMatch(MatchingInput m)
		{
			int originalPos = m.Pos;
			if (Match(m))
				return true;
			m.Pos = originalPos;
			return false;
		}

		public bool ApplyTo(MatchingInput m)
		{
			SavedPos backup = m.MarkPos();
			bool result = SafeMatch(m);
			if (result)
	    		m.AllMatched = m.Substring(backup.Pos, m.Pos - backup.Pos);
			m.RemovePos(backup);
			return result;
		}

		public static Pattern Is(string s)
		{
			return new IsPattern(s);
		}

		public static Pattern AnyOf(string s)
		{
			return new AnyOfPattern(s);
		}

		public static Pattern NoneOf(string s)
		{
			return new NoneOfPattern(s);
		}

		/// <summary>
		/// NoneOf with an empty set accepts any single character and fails only when no character
		/// is left.
		/// </summary>
		public static Pattern Move()
		{
			return new NoneOfPattern("");
		}

		public static Pattern Move(int n)
		{
			NoneOfPattern m = new NoneOfPattern("");
			return m[n, n];
		}

		public Pattern Rep()
		{
			return new RepPattern(this, 0, int.MaxValue);
		}

		public Pattern Rep(int fromCount)
		{
			return new RepPattern(this, fromCount, int.MaxValue);
		}

		public Pattern Rep(int fromCount, int toCount)
		{
			return new RepPattern(this, fromCount, toCount);
		}

		public Pattern RepJust(int fromToCount)
		{
			return new RepPattern(this, fromToCount, fromToCount);
		}

		public Pattern Test()
		{
			return new TestPattern(this);
		}

		public Pattern Not()
		{
			return new NotPattern(this);
		}

		public Pattern Save(string s)
		{
			return new SavePattern(this, s);
		}

		public Pattern Another(string s)
		{
			return new AnotherPattern(this, s);
		}

		public static Pattern Pos(int p)
		{
			return new PosPattern(p);
		}

		public Pattern And(Pattern p)
		{
			return new AndPattern(this, p);
		}

		public Pattern Or(Pattern p)
		{
			return new OrPattern(this, p);
		}

		public static Pattern Letter()
		{
			return new LetterPattern();
		}

		public static Pattern Lower()
		{
			return new LowerPattern();
		}

		public static Pattern Upper()
		{
			return new UpperPattern();
		}

		public static Pattern Digit()
		{
			return new DigitPattern();
		}

		public static Pattern HexDigit()
		{
			return new HexDigitPattern();
		}

		public static Pattern WhiteSpace()
		{
			return new WhiteSpacePattern();
		}

		/// <summary>
		/// C# binds &amp; tighter than ^ and ^ tighter than |, so a sequence may follow ^ without
		/// brackets, but alternatives must be parenthesised.
		/// </summary>
		public static bool operator ^(MatchingInput m, Pattern p)
		{
			return p.ApplyTo(m);
		}

		/// <summary>
		/// Matches at the start of a fresh input built from the string; only the result is kept.
		/// </summary>
		public static bool operator ^(string s, Pattern p)
		{
			return p.ApplyTo(new MatchingInput(s));
		}

		public static Pattern operator +(Pattern p)
		{
			return p.Test();
		}

		public static Pattern operator -(Pattern p)
		{
			return p.Not();
		}

		public static Pattern operator !(Pattern p)
		{
			return p.Not();
		}

		public static Pattern operator &(Pattern p1, Pattern p2)
		{
			return p1.And(p2);
		}

		public static Pattern operator |(Pattern p1, Pattern p2)
		{
			return p1.Or(p2);
		}
	}

	public class IsPattern : Pattern {
		string TextToMatch;

		public IsPattern(string s)
		{
			TextToMatch = s;
		}

		public override bool Match(MatchingInput m)
		{
			// Compares the next characters with the text; a short read at the end of input makes
			// them differ.
			if (m.Substring(m.Pos, TextToMatch.Length) == TextToMatch) {
				m.Pos += TextToMatch.Length;
				return true;
			}
			return false;
		}
	}

	public class AnyOfPattern : Pattern {
		string CharsetToMatch;

		public AnyOfPattern(string s)
		{
			CharsetToMatch = s;
		}

		public override bool Match(MatchingInput m)
		{
			string nextc = m.Substring(m.Pos, 1);
			// The empty result at the end of input must be ruled out, because IndexOf of an empty
			// string returns 0.
			if (nextc.Length > 0 && CharsetToMatch.IndexOf(nextc) >= 0) {
				m.Pos += 1;
				return true;
			}
			return false;
		}
	}

	public class NoneOfPattern : Pattern {
		string CharsetToMatch;

		public NoneOfPattern(string s)
		{
			CharsetToMatch = s;
		}

		public override bool Match(MatchingInput m)
		{
			string nextc = m.Substring(m.Pos, 1);
			if (nextc.Length > 0 && CharsetToMatch.IndexOf(nextc) < 0) {
				m.Pos += 1;
				return true;
			}
			return false;
		}
	}

	public class RepPattern : Pattern {
		Pattern PatternToMatch;
		int MinCount;
		int MaxCount;

		public RepPattern(Pattern p, int fromCount, int toCount)
		{
			PatternToMatch = p;
			MinCount = fromCount;
			MaxCount = toCount;
		}

		/// <summary>
		/// Greedy without giving back: each repetition keeps what it took, so Letter()[1] &amp;
		/// Letter() fails on "ab", since the repetition takes both letters.
		/// </summary>
		public override bool Match(MatchingInput m)
		{
			int matched;
			for (matched = 0; matched < MaxCount; matched++) {
				int start = m.Pos;
				if (!PatternToMatch.SafeMatch(m))
					break;
				// A match that takes nothing would match as often as asked
				if (m.Pos == start)
					return true;
			}
			// Fewer successes than MinCount fail, leaving the position after the partial matches
			// unless the caller restores it through SafeMatch.
			return matched >= MinCount;
		}
	}
}
