/*
 * Shared helpers for names, strings and numbers: recognition patterns, text escaping for XML, C#
 * and quoted literals, and a reversible encoding of any name into a C# identifier. The file also
 * covers number evaluation, option sets and small string builders. The static constructor fills
 * DigitTable, the patterns and the CharName/NameChar tables before any member is used. The
 * escapers share one loop: take a run of plain characters, then the special cases, then Move past
 * one character, stopping when nothing is left.
 */
using System;
using System.IO;

using System.Collections;

using PatternMatching;

namespace Utilities
{
	public static class Utility
  {
    public static Hashtable CharName;
    public static Hashtable NameChar;
    public static Pattern NameP;
    public static Pattern NumberP;
    public static Pattern EolP;
    public static Pattern WsP;
    public static Pattern OpenerP;
    public static Pattern CloserP;
    public static Pattern TextP;
    public static string SpecialCallName = "0call";
    public static string SpecialThrowName = "0throw";
    public static string SpecialArgsName = "0args";
    public static string SpecialResultName = "0return";
    public static string SpecialHistoryName = "0history";
    public static string SpecialNoName = "0noname";

    // Convert string s to have XML-escaped characters
    public static string XMLEscape(string s)
    {
      MatchingInput mi = new MatchingInput(s);
      string result = "";
      do
      {
        if (mi^Pattern.AnyOf("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz 0123456789`~!@#$%^*()_-+={}|[]\\:;'?/.,")[1]) result += mi.AllMatched;
        else if (mi^Pattern.Is("&")) result += "&amp;";
        else if (mi^Pattern.Is("<")) result += "&lt;";
        else if (mi^Pattern.Is(">")) result += "&gt;";
        else if (mi^Pattern.Is("\"")) result += "&quot;";
        else if (mi^Pattern.Move()) result += "&#" + System.Convert.ToUInt32(mi.AllMatched[0]).ToString() + ";";
        else break;
      }
      while (true);
      return result;
    }

    // Convert string s to have escaped characters for C# strings
    public static string CsEscape(this string s)
    {
      MatchingInput mi = new MatchingInput(s);
      string result = "";
      do
      {
        if (mi^Pattern.AnyOf("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz 0123456789`~!@#$%^*()_-+={}|[]:;'?/.,<>&")[1]) result += mi.AllMatched;
        else if (mi^Pattern.AnyOf("\\\"")) result += "\\" + mi.AllMatched;
        else if (mi^Pattern.Is("\n")) result += "\\n";
        else if (mi^Pattern.Is("\r")) result += "\\r";
        else if (mi^Pattern.Is("\t")) result += "\\t";
        else if (mi^Pattern.Move()) result += mi.AllMatched[0] >= 160 ? mi.AllMatched : "\\u" + System.Convert.ToUInt32(mi.AllMatched[0]).ToString("X4");
        else break;
      }
      while (true);
      return result;
    }

    public static void SetupCharNames()
    {
      CharName = new Hashtable();
      CharName["~"] = "t";
      CharName["`"] = "bq";
      CharName["!"] = "ex";
      CharName["@"] = "at";
      CharName["$"] = "s";
      CharName["%"] = "pc";
      CharName["^"] = "v";
      CharName["&"] = "and";
      CharName["*"] = "x";
      CharName["-"] = "m";
      CharName["+"] = "p";
      CharName["="] = "eq";
      CharName["|"] = "or";
      CharName["\\"] = "bs";
      CharName["<"] = "lt";
      CharName[">"] = "gt";
      CharName["?"] = "q";
      CharName["/"] = "sl";
      CharName["_"] = "u";
      CharName[":"] = "c";

      // NameChar inverts CharName for UnCsNameize. This works because every CharName value is
      // distinct and lowercase, which the decoding pattern there requires.
      NameChar = new Hashtable();
      {
        foreach (string schar in CharName.Keys)
        {
          NameChar[CharName[schar]] = schar;
        }
      }
    }

    // Convert name to a name that is legal in C#
    public static string CsNameize(this string name)
    {
      MatchingInput mi = new MatchingInput(name);
      // Names that already are identifiers pass unchanged, except a lone "_" or names starting
      // with "_0". Since a leading "_" must be followed by a letter, a nonzero digit or "_", the
      // "_0" prefix marks only encoded names.
      if (mi^(Pattern.Is("_")&(Pattern.Letter()|Pattern.AnyOf("123456789")|Pattern.Is("_"))|Pattern.Letter())&(Pattern.Letter()|Pattern.Digit()|Pattern.Is("_"))[0]&Pattern.Pos(-1)) return name;
      string result = "_0";
      do
      {
        // Letters and digits copy through. Each other character becomes "_", then its CharName
        // code or decimal character code, then "C": "a-b" gives "_0a_mCb" and "a b" gives
        // "_0a_32Cb".
        if (mi^(Pattern.Letter()|Pattern.Digit())[1]) result += mi.AllMatched;
        else if (mi^Pattern.Move())
        {
          if (CharName.ContainsKey(mi.AllMatched)) result += "_" + (string) CharName[mi.AllMatched] + "C";
          else result += "_" + System.Convert.ToInt32(mi.AllMatched[0]) + "C";
        }
        else break;
      } while (true);
      return result;
    }

    // Reverse of CsNameize: could be used to restore a nameized name
    public static string UnCsNameize(string name)
    {
      // Only names with the "_0" prefix are decoded, so "_0a_mCb" turns back into "a-b". An
      // unknown lowercase code is kept as written.
      MatchingInput mi = new MatchingInput(name);
      if (!(mi^Pattern.Is("_0"))) return name;
      string result = "";
      do
      {
        if (mi^Pattern.NoneOf("_")[1]) result += mi.AllMatched;
        else if (mi^Pattern.Is("_")&Pattern.Digit()[1].Save("n")&Pattern.Is("C"))
        {
          result += System.Convert.ToString(System.Convert.ToChar(System.Convert.ToInt32(mi["n"])));
        }
        else if (mi^Pattern.Is("_")&Pattern.Lower()[1].Save("n")&Pattern.Is("C"))
        {
          if (NameChar.ContainsKey(mi["n"])) result += (string) NameChar[mi["n"]];
          else result += mi.AllMatched;
        }
        else if (mi^Pattern.Move()) result += mi.AllMatched;
        else break;
      } while (true);
      return result;
    }

    // Put C-ized escape pairs inside a string - used to build C strings
    public static string QuoteString(string s)
    {
      MatchingInput mi = new MatchingInput(s);
      string result = "";
      do
      {
        // Characters outside the plain set become \( plus the decimal code plus ), e.g. a newline
        // gives \(10). The whole result is wrapped in double quotes.
        if (mi^(Pattern.Letter()|Pattern.Digit()|Pattern.AnyOf(" ~`!@#$%^&*()_+-={}|[]:;'<>?,./"))[1]) result += mi.AllMatched;
        else if (mi^Pattern.AnyOf("\\\"")) result += "\\" + mi.AllMatched;
        else if (mi^Pattern.Move()) result += "\\(" + System.Convert.ToUInt32(mi.AllMatched[0]).ToString() + ")";
        else break;
      } while (true);
      return "\"" + result + "\"";
    }

    public static void SetupPatterns()
    {
      // Since & binds tighter than |, NameP is an optional "$" prefix before a run of letters,
      // digits, "_" and "$" or a run of operator symbols. Otherwise it is a run of "$", a run of
      // ".", or a single "," or ";".
      NameP = Pattern.Is("$")[0]&((Pattern.Letter()|Pattern.Digit()|Pattern.AnyOf("_$"))[1]|Pattern.AnyOf("~`!@%^&*-+=|:<>?/\\$")[1])|Pattern.Is("$")[1]|Pattern.Is(".")[1]|Pattern.Is(",")|Pattern.Is(";");
      // A leading "_" marks a negative number for EvalNumber. Digits may carry "_" separators
      // after the first one, hex needs 0x and one hex digit, and no letter may directly follow.
      NumberP = Pattern.Is("_")[0,1]&(Pattern.Is("0")&Pattern.AnyOf("xX")&Pattern.HexDigit()&(Pattern.HexDigit()|Pattern.Is("_"))[0]|Pattern.Digit()&(Pattern.Digit()|Pattern.Is("_"))[0])&Pattern.Letter().Not();
      EolP = Pattern.Is("\n")|Pattern.Is("\r")&Pattern.Is("\n")[0,1];
      WsP = ((Pattern.AnyOf("\n\r").Not()&Pattern.WhiteSpace())[1]|Pattern.Is("#")&Pattern.NoneOf("\n\r")[0]|Pattern.Is("/*")&(Pattern.NoneOf("*")[1]|Pattern.Is("*")&Pattern.Is("/").Not())[0]&Pattern.Is("*/"))[1];
      OpenerP = Pattern.Is("'")[0,1]&Pattern.AnyOf("({[");
      CloserP = Pattern.AnyOf("]})");
      TextP = Pattern.NoneOf("\n\r");
    }

    /// <summary>
    /// Maps each decimal and hex digit character, in either case, to its value for EvalNumber.
    /// </summary>
    static Hashtable DigitTable;

    static void SetupDigitTable()
    {
      DigitTable = new Hashtable();

      DigitTable["0"] = 0L;
      DigitTable["1"] = 1L;
      DigitTable["2"] = 2L;
      DigitTable["3"] = 3L;
      DigitTable["4"] = 4L;
      DigitTable["5"] = 5L;
      DigitTable["6"] = 6L;
      DigitTable["7"] = 7L;
      DigitTable["8"] = 8L;
      DigitTable["9"] = 9L;
      DigitTable["a"] = 10L;
      DigitTable["b"] = 11L;
      DigitTable["c"] = 12L;
      DigitTable["d"] = 13L;
      DigitTable["e"] = 14L;
      DigitTable["f"] = 15L;
      DigitTable["A"] = 10L;
      DigitTable["B"] = 11L;
      DigitTable["C"] = 12L;
      DigitTable["D"] = 13L;
      DigitTable["E"] = 14L;
      DigitTable["F"] = 15L;
    }

    static Utility()
    {
      SetupDigitTable();
      SetupPatterns();
      SetupCharNames();
    }

    public static string QuoteName(string n)
    {
      // Keywords are checked first, so a keyword is always quoted even though it may also look
      // like a name. Numbers get only the "'" prefix, names return unchanged, and anything else is
      // quoted.
      if (Keywords.KeywordInfo.KnownKeywords.Contains(n))
      {
        return "'" + QuoteString(n);
      }
      else if (n^NumberP&Pattern.Pos(-1))
      {
        return "'" + n;
      }
      else if (n^NameP&Pattern.Pos(-1))
      {
        return n;
      }
      else
      {
        return "'" + QuoteString(n);
      }
    }

    public static void PrintWithIndent(TextWriter outp, int indent, string s)
    {
      for (int n = 0; n < indent; ++n)
      {
        outp.Write("  ");
      }
      outp.WriteLine(s);
    }

    public static Hashtable ProcessOptions(string opts, string defaults)
    {
      Hashtable ht = new Hashtable();
      string opstring = opts;
      // An empty string or "+" selects the defaults, and "-" selects none. Each remaining
      // character becomes a key with a null value, so callers test membership; "ab" gives keys 'a'
      // and 'b'.
      if (opts == "" || opts == "+")
      {
        opstring = defaults;
      }
      else if (opts == "-")
      {
        opstring = "";
      }
      foreach (char c in opstring)
      {
        ht[c] = null;
      }
      return ht;
    }

    public static string TupleFieldName(int n)
    {
      return n.ToString();
    }

    public static string TempName(int n)
    {
      return "0temp" + n;
    }

    public static long EvalNumber(string s)
    {
      MatchingInput mi = new MatchingInput(s);

      long result = 0;
      bool minus = false;
      long radix = 10;
      // Trace for "_0x1_F": "_" sets minus and "0x" sets radix 16. Then 1, a skipped "_" and F
      // give 1*16+15 = 31, which is negated to -31.
      if (mi^Pattern.Is("_")) minus = true;
      if (mi^Pattern.Is("0")&Pattern.AnyOf("xX")) radix = 16;
      while (mi^Pattern.Move())
      {
        if (mi.AllMatched != "_") result = result*radix + (long) DigitTable[mi.AllMatched];
      }
      if (minus) result = -result;
      return result;
    }

    public static string Repl(string s, int n)
    {
      // Repl("ab", 3) gives "ababab", and a count of zero gives an empty string.
      if (n == 0) return "";
      string result = s;
      for (int k = 1; k < n; ++k) result += s;
      return result;
    }

    public static ArrayList MakeArrayList(params object[] args)
    {
      return new ArrayList(args);
    }

  }

}
