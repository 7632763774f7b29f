/*
 * Tests a token array against patterns built by combining small matcher objects, each advancing a
 * shared integer cursor. A LexicalScanner holds the tokens and cursors, and a ParserState wraps it
 * with precedence, an environment table and a location. Pattern trees are built with the static
 * LexPat factories plus the &, | and indexer operators. A match is started with state ^ pattern,
 * which records the start position and rewinds the cursor if the match fails. Individual matchers
 * may leave the cursor moved on failure, so a failed branch relies on its caller to restore the
 * position.
 */
using LT = Lexemes.LexicalToken;
using LP = Lexemes.LexPhrase;
using LG = Lexemes.LexGroup;
using LN = Lexemes.LexName;
using LK = Lexemes.LexKeyword;
using LS = Lexemes.LexString;
using LCS = Lexemes.LexComplexString;
using LNU = Lexemes.LexNumber;
using Syntax;
using System;
using System.Collections;
using Utilities;
using Where;
using Lexemes;

namespace LexPatterns {
	// Defines patterns for recognizing what already has been read in the
	// token sequence.
	// - a pattern is a class with one public method: Match, that
	// given a parser state returns false if no match, or returns true
	// and updates the given parser state.
	
	public class LexicalScanner {
		public LexicalToken[] Tokens;
		/// <summary>
		/// Position of the next token a pattern will examine; it may run one past the end after a
		/// failed token test.
		/// </summary>
		public int Cursor;
		/// <summary>
		/// Start of the current match attempt, set by operator^ and used by Backup, the indexer,
		/// Next and Where.
		/// </summary>
		public int LastCursor;
		
		public LexicalScanner() {
			Tokens = new LexicalToken[0] ;
			Cursor = 0;
			LastCursor = 0;
			}

		/// <summary>
		/// Starts both cursors at the phrase's Offset, so matching begins partway into the phrase's
		/// token array.
		/// </summary>
		public LexicalScanner(LexPhrase p) {
			Tokens = p.Tokens ;
			Cursor = p.Offset;
			LastCursor = p.Offset;
			}
		
		public void Backup() {
			Cursor = LastCursor;
			}
		}

	public class ParserState {
		public LexicalScanner Scanner;
		public long Precedence;
		public Hashtable Env;
		public SynFrame Self;
		public Location Origin; //Where the ParserState is defined (the definition level)
	
		// Constructor
		public ParserState() {
			Scanner = new LexicalScanner();
			Precedence = 0;
			Env = new Hashtable();
			Self = null;
			Origin = new Location();
			}
		//Constructor used to construct a section of the state (used by patterns)
		public ParserState(ParserState s) {
			// Scanner and Env are shared references, so cursor moves and table changes made
			// through this copy are seen by the original state.
			Scanner = s.Scanner;
			Precedence = s.Precedence;
			Env = s.Env;
			Self = s.Self;
			Origin = s.Where();
			}
		//Constructor used for changing precedence
		public ParserState (ParserState s, long p) {
			Scanner = s.Scanner;
			Precedence = p;
			Env = s.Env;
			Self = s.Self;
			Origin = s.Where();
			}
		//Constructor used for recursing into phrase
		public ParserState (ParserState s, LexPhrase p) {
			// A fresh scanner gives the phrase its own cursors, leaving the outer state's position
			// untouched.
			Scanner = new LexicalScanner(p);
			Precedence = 0;
			Env = s.Env;
			Self = s.Self; 
			Origin = s.Where();
			}
		
		//Next n lexemes ahead
		public LexicalToken this[int n] {
			// Counts from LastCursor, the start of the current match, not from Cursor; past the
			// end it yields a LexicalToken that carries only a location.
			get {
				if(Scanner.LastCursor + n < Scanner.Tokens.Length)
					return Scanner.Tokens[Scanner.LastCursor + n];
				else return new LexicalToken(this.Where());
				}
			}
		public LexicalToken Next() {
			if(Scanner.LastCursor < Scanner.Tokens.Length)
				return Scanner.Tokens[Scanner.LastCursor];
			else return new LexicalToken(this.Where());
			}

		//Copy with its own Env table
		public ParserState CloneEnv() {
			ParserState newstate = new ParserState(this);
			// The Hashtable clone is shallow, so the copy gets its own table but its keys and
			// values are the same objects as the original's.
			newstate.Env = (Hashtable)Env.Clone();
			return newstate;
			}
		
		//Location of last token matched or state's Origin
		public Location Where() {
			if(Scanner.Tokens.Length == 0)
				return Origin;
			// Past the end, the last token's location is reported; for example, with 4 tokens and
			// LastCursor 4 it uses Tokens[3].
			if(Scanner.LastCursor >= Scanner.Tokens.Length)
				return Scanner.Tokens[Scanner.Tokens.Length-1].Where;
			else return Scanner.Tokens[Scanner.LastCursor].Where;
			}			
		}
		
	public class LexPat {
		public LexPat() { }//Keep the compiler happy
		public LexRepPat this[int n] {
			// p[n] means at least n repetitions with no upper bound; p[n, m] bounds both ends.
			get { return new LexRepPat(this, n, int.MaxValue); }
			}
		public LexRepPat this[int n, int m] {
			get { return new LexRepPat(this, n, m); }
			}
		public virtual bool Match(ParserState s) {
			return false; //Default matches nothing
			}
		public LexPat Test() {
			return new LexTestPat(this);
			}
		public LexPat Not() {
			return new LexNotPat(this);
			}

		//Constructors
		public static LexPat IsGroup() {
			return new LexIsGroupPat(null, 0, int.MaxValue);
			}
		public static LexPat IsGroup(params String[] o) {
			return new LexIsGroupPat(o, 0, int.MaxValue);
			}
		public static LexPat IsGroup(String o, int min) {
			return new LexIsGroupPat(new String[]{o}, min, int.MaxValue);
			}
		public static LexPat IsGroup(String o, int min, int max) {
			return new LexIsGroupPat(new String[]{o}, min, max);
			}
		public static LexPat IsGroup(int min, int max) {
			return new LexIsGroupPat(null, min, max);
			}
		public static LexPat IsName() {
			return new LexIsNamePat(null);
			}
		public static LexPat IsName(String n) {
			return new LexIsNamePat(n);
			}
		public static LexPat IsKeyword(String o) {
			return new LexIsKeywordPat(o);
			}
		public static LexPat IsNumber() {
			return new LexIsNumberPat();
			}
		public static LexPat IsString() {
			return new LexIsStringPat();
			}
		public static LexPat IsComplexString() {
			return new LexIsComplexStringPat();
			}
		public static LexPat Pos(int n) {
			return new LexPosPat(n);
			}
		public static LexPat Move() {
			return new LexMovePat(1);
			}
		public static LexPat Move(int n) {
			return new LexMovePat(n);
			}

		//Handling inputs to lexical patterns
		public static bool operator^ (ParserState s, LexPat p) {
			// Records where this attempt starts so that a failed match can rewind Cursor to it.
			s.Scanner.LastCursor = s.Scanner.Cursor;
			if(p.Match(s))
				return true;
			else {
				s.Scanner.Cursor = s.Scanner.LastCursor;
				return false;
				}
			}
		/// <summary>
		/// Sequence: p1 then p2 from where p1 stopped.
		/// </summary>
		public static LexPat operator&(LexPat p1, LexPat p2) {
			return new LexAndPat(p1,p2);
			}
		public static LexPat operator|(LexPat p1, LexPat p2) {
			// Ordered choice: p2 is tried only if p1 fails.
			return new LexOrPat(p1,p2);
			}
		}	
		
	public class LexIsGroupPat : LexPat {
		private String[] Openers;
		private int MinCount; //Minimum number of tokens in group
		private int MaxCount; //Max # tokens in group

		public LexIsGroupPat(String[] o, int min, int max) { //Null array means any
			Openers = o;
			MinCount = min;
			MaxCount = max;
			}
		public override bool Match(ParserState s) {
			if(s.Scanner.Cursor >= s.Scanner.Tokens.Length || !(s.Scanner.Tokens[s.Scanner.Cursor] is LG))
				return false;
			LG g = (LG)s.Scanner.Tokens[s.Scanner.Cursor];
			// The cursor moves before the opener and size checks, so a group with the wrong opener
			// or size still leaves it advanced; callers rewind on failure.
			s.Scanner.Cursor++;
			if(Openers != null) {//A null array specifies any opener
				bool o = false;
				foreach(string t in Openers)
					if(g.Opener == t) {
						o = true;
						break;
						}
				if(!o)
					return false;
				}
			// Bounds are inclusive; with IsGroup("(", 1, 2), a group holding 3 tokens fails.
			return (g.Tokens.Length >= MinCount && g.Tokens.Length <= MaxCount);
			}
		}
	public class LexIsNamePat : LexPat {
		private String TextValue; //Null value means any name

		public LexIsNamePat(String n) {
			TextValue = n;
			}
		public override bool Match(ParserState s) {
			// Incrementing first means that at the end of input Cursor becomes Length+1, and the
			// bounds check then returns false.
			s.Scanner.Cursor++;
			return (s.Scanner.Cursor <= s.Scanner.Tokens.Length && s.Scanner.Tokens[s.Scanner.Cursor-1] is LN && (TextValue == null || TextValue == ((LN)s.Scanner.Tokens[s.Scanner.Cursor-1]).TextValue));
			}
		}
	public class LexIsKeywordPat : LexPat {
		private String TextValue;

		public LexIsKeywordPat(String n) {
			TextValue = n;
			}
		public override bool Match(ParserState s) {
			s.Scanner.Cursor++;
			// Unlike LexIsNamePat, a null TextValue here matches only a keyword whose TextValue is
			// also null.
			return (s.Scanner.Cursor <= s.Scanner.Tokens.Length && s.Scanner.Tokens[s.Scanner.Cursor-1] is LK && TextValue == ((LK)s.Scanner.Tokens[s.Scanner.Cursor-1]).TextValue);
			}
		}
	public class LexIsNumberPat : LexPat {
		public LexIsNumberPat() {
			}
		public override bool Match(ParserState s) {
			s.Scanner.Cursor++;
			return (s.Scanner.Cursor <= s.Scanner.Tokens.Length && s.Scanner.Tokens[s.Scanner.Cursor-1] is LNU);
			}
		}
	public class LexIsStringPat : LexPat {
		public LexIsStringPat() {
			}
		public override bool Match(ParserState s) {
			s.Scanner.Cursor++;
			return (s.Scanner.Cursor <= s.Scanner.Tokens.Length && s.Scanner.Tokens[s.Scanner.Cursor-1] is LS);
			}
		}
	public class LexIsComplexStringPat : LexPat {
		public LexIsComplexStringPat() {
			}
		public override bool Match(ParserState s) {
			s.Scanner.Cursor++;
			return (s.Scanner.Cursor <= s.Scanner.Tokens.Length && s.Scanner.Tokens[s.Scanner.Cursor-1] is LCS);
			}
		}
	public class LexPosPat : LexPat {
		private int QueryPos;
		public LexPosPat(int n) {
			QueryPos = n;
			}
		public override bool Match(ParserState s) {
			// Consumes nothing. A negative value counts back from the end: with 5 tokens, Pos(-1)
			// requires Cursor 5 (after the last token) and Pos(-2) requires Cursor 4.
			if(QueryPos >= 0)
				return (s.Scanner.Cursor == QueryPos);
			else return (s.Scanner.Cursor == s.Scanner.Tokens.Length + QueryPos + 1);
			}
		}
	public class LexMovePat : LexPat {
		private int MoveCount;
		public LexMovePat(int n) {
			MoveCount = n;
			}
		public override bool Match(ParserState s) {
			int newPos = s.Scanner.Cursor + MoveCount;
			// Allows any target from 0 to Length inclusive, so negative counts move backward; an
			// out-of-range move fails without changing Cursor.
			if(newPos >= 0 && newPos <= s.Scanner.Tokens.Length) {
				s.Scanner.Cursor = newPos;
				return true;
				}
			else return false;
			}
		}
	public class LexTestPat : LexPat {
		private LexPat Pat;
		public LexTestPat(LexPat p) {
			Pat = p;
			}
		public override bool Match(ParserState s) {
			int oldPos = s.Scanner.Cursor;
			bool m = Pat.Match(s);
			// Lookahead: the cursor is restored whether or not the inner pattern matched.
			s.Scanner.Cursor = oldPos;
			return m;
			}
		}
	public class LexNotPat : LexPat {
		private LexPat Pat;
		public LexNotPat(LexPat p) {
			Pat = p;
			}
		public override bool Match(ParserState s) {
			int oldPos = s.Scanner.Cursor;
			// Negative lookahead: succeeds only when the inner pattern fails, and never consumes
			// tokens.
			bool m = !Pat.Match(s);
			s.Scanner.Cursor = oldPos;
			return m;
			}
		}
	public class LexRepPat : LexPat {
		private LexPat Pat;
		private int MinCount;
		private int MaxCount;
		public LexRepPat(LexPat p, int n, int m) {
			Pat = p; //Repeated pattern
			MinCount = n; //Minimum repetitions
			MaxCount = m; //Maximum repetitions
			}
		public override bool Match(ParserState s) {
			int count;
			// Greedy with no backtracking: it keeps matching until the pattern fails or MaxCount
			// is reached, and rewinds only the failed attempt. With MinCount 2 and one success, it
			// returns false with the cursor after that one match.
			for(count = 0; count < MaxCount; ) {
				int oldPos = s.Scanner.Cursor;
				if(Pat.Match(s))
					count++;
				else {
					s.Scanner.Cursor = oldPos;
					break;
					}
				}
			return (count >= MinCount);
			}
		}
	public class LexAndPat : LexPat {
		private LexPat PatternToMatch1;
		private LexPat PatternToMatch2;
		public LexAndPat(LexPat p1, LexPat p2) {
			PatternToMatch1 = p1;
			PatternToMatch2 = p2;
			}
		public override bool Match(ParserState s) {
			// If p1 succeeds and p2 fails, the cursor is left wherever p2 stopped; the caller must
			// restore it.
			return (PatternToMatch1.Match(s) && PatternToMatch2.Match(s));
			}
		}
	public class LexOrPat : LexPat {
		private LexPat PatternToMatch1;
		private LexPat PatternToMatch2;
		public LexOrPat(LexPat p1, LexPat p2) {
			PatternToMatch1 = p1;
			PatternToMatch2 = p2;
			}
		public override bool Match(ParserState s) {
			int oldPos = s.Scanner.Cursor;
			if(PatternToMatch1.Match(s))
				return true;
			else s.Scanner.Cursor = oldPos;
			return PatternToMatch2.Match(s);
			}
		}
	}
