/*
 * Turns program text into a tree of lexical tokens: a top-level group of phrases, where a phrase
 * is a run of names, keywords, numbers, strings and nested groups that ends at a separator or
 * declaration keyword. The public Parse wraps the reader in a ScanningInfo that carries the match
 * position and line count. It then hands that to the recursive group parser or, with the 't'
 * option, to the text-template parser. The group parser calls itself for each opener and for each
 * \{ inside strings and templates. It re-enters the public Parse for include files, so those share
 * the include prefixes, the include history and the static option table.
 */
using System.Collections;
using PatternMatching;
using Lexemes;
using Keywords;
using Utilities;
using NetPath;
using CommandLine;

namespace Lexer {
	class LexicalAnalyzer {
		/// <summary>
		/// Option letters parsed from the constructor's option string. The table is static and
		/// reassigned by each constructor, so the last analyzer built decides the options that
		/// every instance and every ScanningInfo reads at parse time.
		/// </summary>
		public static Hashtable LexicalOptions = new Hashtable();
		bool Verbose;
		ArrayList IncludePrefixes;
		/// <summary>
		/// Include paths already seen; a repeated path is skipped only when the include naming it
		/// again is marked conditional.
		/// </summary>
		Hashtable AlreadyIncluded;

		/// <summary>
		/// Per-source scanning state: the buffered matcher over the reader, the name written into
		/// locations, and the current line, starting at 1.
		/// </summary>
		class ScanningInfo {
			public MatchingInput Input;
			public string FileName;
			public string UsedName;
			public int LineCount;

			public ScanningInfo(System.IO.TextReader r, string f) {
				Input = new MatchingInput(r);
				FileName = f;
				UsedName = f;
				// With the 's' option, locations show only the part after the last / or \. The
				// repeated run of non-separators plus a separator is greedy, so for
				// "src/lib/a.txt" it consumes "src/lib/" and UsedName becomes "a.txt". A name with
				// no separator fails the match and stays whole; a trailing double quote is
				// trimmed.
				if (LexicalOptions.ContainsKey('s')) {
					MatchingInput sepIn = new MatchingInput(f);
					if (sepIn ^ (Pattern.NoneOf("/\\")[0] & Pattern.AnyOf("/\\"))[1])
						UsedName = sepIn.Substring(sepIn.Pos).TrimEnd('"');
				}
				LineCount = 1;
			}
		}

		/// <summary>
		/// Line ending written into string and template text in place of the one found; null means
		/// the found ending is kept, as AppropriateEol shows.
		/// </summary>
		string EolUsed;

		public LexicalAnalyzer() : this("", "")
		{
		}

		public LexicalAnalyzer(string opts, string prefix)
		{
			// Splits the prefix string at semicolons: each pass skips one optional ';' and adds
			// the following run of other characters, so "inc/;lib/" yields "inc/" and "lib/". Two
			// semicolons in a row or the end of the string ends the list, and an empty string
			// gives no prefixes.
			MatchingInput prefixes = new MatchingInput(prefix);
			LexicalOptions = CommandLineInfo.ParseOptions(opts);

			Verbose = LexicalOptions.ContainsKey('v');

			IncludePrefixes = new ArrayList();
			AlreadyIncluded = new Hashtable();
			while (true) {
				if (prefixes ^ Pattern.Is(";")[1]) {
				}
				if (prefixes ^ Pattern.NoneOf(";")[1])
					IncludePrefixes.Add(prefixes.AllMatched);
				else
					break;
			}

			// 'n' is checked first, so it wins when both 'n' and 'm' are given.
			if (LexicalOptions.ContainsKey('n'))
				EolUsed = null;
			else if (LexicalOptions.ContainsKey('m'))
				EolUsed = "\r\n";
			else
				EolUsed = "\n";
		}

		/// <summary>
		/// Maps a kind from the keyword tables to a token class: KEYWORD and DECLARATION both
		/// become LexKeyword, and every kind not listed, STRING included, becomes LexString.
		/// </summary>
		LexText MakeTextToken(string k, string v, Where.Location w)
		{
			if (k == "KEYWORD" || k == "DECLARATION")
				return new LexKeyword(v, w);
			if (k == "NAME")
				return new LexName(v, w);
			if (k == "SEPARATOR")
				return new LexSeparator(v, w);
			return new LexString(v, w);
		}

		/// <summary>
		/// Runs for a whole source and again for each include file, so ResetKeywords is called on
		/// every run, with the 'k' option passed negated. Templating applies only when the caller
		/// allows it and 't' is set; otherwise the result is the top-level group opened by "|-".
		/// </summary>
		public LexicalToken Parse(System.IO.TextReader inputText, string sourceName, bool allowTemplating)
		{
			KeywordInfo.ResetKeywords(!LexicalOptions.ContainsKey('k'));

			ScanningInfo input = new ScanningInfo(inputText, sourceName);
			if (allowTemplating && LexicalOptions.ContainsKey('t'))
				return ParseWithTemplate(input);
			return Parse(input, "|-");
		}

		string AppropriateEol(string foundEol)
		{
			if (EolUsed == null)
				return foundEol;
			return EolUsed;
		}

		/// <summary>
		/// Treats the whole input as text. Characters other than backslash and line ends, and any
		/// backslash not followed by {, are collected, and line ends are normalised and counted.
		/// The marker \{.} is consumed and yields nothing, and \{ starts a nested "{" group. Text
		/// runs and groups are kept in source order in one LexComplexString.
		/// </summary>
		LexicalToken ParseWithTemplate(ScanningInfo input)
		{
			ArrayList contents = new ArrayList();
			string str = "";
			while (true) {
				if (input.Input ^ (Pattern.NoneOf("\\\n\r")[1] | Pattern.Is("\\") & Pattern.Is("{").Not())) {
					str += input.Input.AllMatched;
				} else if (input.Input ^ Utility.EolP) {
					str += AppropriateEol(input.Input.AllMatched);
					input.LineCount++;
				} else if (input.Input ^ Pattern.Is("\\{.}")) {
				} else {
					// Pending text is flushed before a group is parsed, so text and groups stay in
					// source order.
					if (str != "") {
						contents.Add(new LexString(str, new Where.Location(input.UsedName, input.LineCount)));
						str = "";
					}
					if (input.Input ^ Pattern.Is("\\{")) {
						if (input.Input ^ Pattern.Is(".}")) {
							if (input.Input ^ Pattern.WhiteSpace()[0] & Pattern.Pos(-1))
								break;
						} else
							contents.Add(Parse(input, "{"));
					} else
						break;
				}
			}

			return new LexComplexString(contents, new Where.Location(input.UsedName, input.LineCount));
		}

		/// <summary>
		/// Reads one XML element as text, starting at '&lt;' and a letter. The start tag is copied
		/// with its attributes; inner skips quoted values and any / not followed by &gt;. A start
		/// tag that does not end in &gt; is returned alone, with "/&gt;" appended when present.
		/// Otherwise text runs to the close tag matching the element name, counting nested
		/// same-named start tags. For &lt;b&gt;x&lt;b&gt;y&lt;/b&gt;&lt;/b&gt;, the inner &lt;b&gt;
		/// raises nesting to 1, the first &lt;/b&gt; lowers it to 0, and the second &lt;/b&gt; ends
		/// the element.
		/// </summary>
		LexicalToken ParseWithXMLTemplate(ScanningInfo input)
		{
			Pattern inner = (Pattern.NoneOf("\"'/>")[1] | Pattern.Is("\"") & Pattern.NoneOf("\"")[0] & Pattern.Is("\"")[0,1]
							 | Pattern.Is("'") & Pattern.NoneOf("'")[0] & Pattern.Is("'")[0,1] | Pattern.Is("/") & Pattern.Is(">").Not())[0];
			Pattern ident = Pattern.Letter() & (Pattern.Letter() | Pattern.Digit() | Pattern.Is("_-."))[0];

			ArrayList contents = new ArrayList();
			string str = "";
			string gi;

			if (input.Input ^ Pattern.Is("<") & ident.Save("gi")) {
				gi = input.Input["gi"];
				str = input.Input.AllMatched;
				if (input.Input ^ inner) {}
				str += input.Input.AllMatched;
				if (input.Input ^ Pattern.Is(">"))
					str += input.Input.AllMatched;
				else {
					if (input.Input ^ Pattern.Is("/>"))
						str += "/>";
					return new LexString(str, new Where.Location(input.UsedName, input.LineCount));
				}
			} else {
				Where.Location.Error("Not start tag at start of XML templating", new Where.Location(input.UsedName, input.LineCount));
				return new LexString("", new Where.Location(input.UsedName, input.LineCount));
			}

			int nesting = 0;
			while (true) {
				// A self-closing tag such as <b/> fails this pattern, because inner will not take
				// a / before >. It is then copied as text by the next branch, so it never changes
				// the nesting.
				if (input.Input ^ ((Pattern.Is("</") | Pattern.Is("<")).Save("tago") & ident.Save("gi") & inner & Pattern.Is(">"))) {
					str += input.Input.AllMatched;
					if (input.Input["gi"] == gi)
						if (input.Input["tago"] == "<")
							nesting++;
						else if (nesting > 0)
							nesting--;
						else
							break;
				} else if (input.Input ^ (Pattern.NoneOf("\\\n\r<")[1] | Pattern.Is("\\") & Pattern.Is("{").Not() | Pattern.Is("<"))) {
					// A '<' that does not form a tag is kept as text, as is any backslash not
					// followed by {.
					str += input.Input.AllMatched;
				} else if (input.Input ^ Utility.EolP) {
					str += AppropriateEol(input.Input.AllMatched);
					input.LineCount++;
				} else if (input.Input ^ Pattern.Is("\\{.}")) {
				} else if (input.Input ^ Pattern.Is("\\{")) {
					// \{ embeds a "{" group; pending text is flushed first to keep the order.
					if (str != "") {
						contents.Add(new LexString(str, new Where.Location(input.UsedName, input.LineCount)));
						str = "";
					}
					contents.Add(Parse(input, "{"));
				} else {
					break;
				}
			}
			// With no embedded groups the element is a plain LexString; otherwise the trailing
			// text is appended and the pieces become a LexComplexString.
			if (contents.Count > 0) {
				if (str != "")
					contents.Add(new LexString(str, new Where.Location(input.UsedName, input.LineCount)));
				return new LexComplexString(contents, new Where.Location(input.UsedName, input.LineCount));
			}
			return new LexString(str, new Where.Location(input.UsedName, input.LineCount));
		}

		/// <summary>
		/// Counts the line ends inside the text of the last successful match by rescanning
		/// AllMatched as a separate input. It must be called straight after the whitespace match,
		/// since any later successful match replaces AllMatched.
		/// </summary>
		void UpdateLineCount(ScanningInfo input)
		{
			ScanningInfo work = new ScanningInfo(new System.IO.StringReader(input.Input.AllMatched), "???");
			while (true) {
				if (work.Input ^ (Utility.TextP[0] & Utility.EolP))
					input.LineCount++;
				else
					break;
			}
		}

		/// <summary>
		/// Parses one group up to the closer for LexOpener, or to the end for the top-level "|-".
		/// Tokens collect in phraseContents. A SEPARATOR or DECLARATION keyword, a closer, or the
		/// end moves a non-empty phrase into contents as a LexPhrase. The first separator found is
		/// recorded for the group, and a different one later is reported as mixed.
		/// </summary>
		LexGroup Parse(ScanningInfo input, string LexOpener)
		{
			ArrayList contents = new ArrayList();
			ArrayList phraseContents = new ArrayList();

			string sepUsed = "";

			if (Verbose)
				System.Console.WriteLine("STARTING GROUP \"{0}\" @{1}:{2}", LexOpener, input.UsedName, input.LineCount);

			// Leading blank lines and whitespace are skipped before openingLineCount is taken, so
			// the group's location starts at its first token.
			while (true) {
				if (input.Input ^ Utility.EolP) {
					if (Verbose)
						System.Console.WriteLine("END OF LINE {0} (at group start)", input.LineCount);
					input.LineCount++;
				} else if (input.Input ^ Utility.WsP) {
					UpdateLineCount(input);
				} else
					break;
			}
			int openingLineCount = input.LineCount;

			while (true) {
				if (input.Input ^ Utility.EolP) {
					input.LineCount++;
					// If only whitespace and line ends remain up to the Pos(-1) position, the loop
					// stops here. In a nested group this leads to the missing-close error below.
					if (input.Input ^ (Utility.WsP | Utility.EolP)[0] & Pattern.Pos(-1)) {
						if (Verbose)
							System.Console.WriteLine("END (with whitespace) OF \"{0}\"", input.UsedName);
						break;
					}
					if (Verbose)
						System.Console.WriteLine("END OF LINE {0}", input.LineCount - 1);
				} else if (input.Input ^ Utility.WsP) {
					int thisLineCount = input.LineCount;
					UpdateLineCount(input);
					if (Verbose)
						System.Console.WriteLine("WHITESPACE @ {0}, line {1}-{2}", input.UsedName, thisLineCount, input.LineCount);
				} else if (input.Input ^ Utility.OpenerP) {
					if (Verbose)
						System.Console.WriteLine("OPEN: {0}", input.Input.AllMatched);
					// An opener starts a nested group, parsed recursively and added to the current
					// phrase as one token; the opener text is passed as LexOpener.
					phraseContents.Add(Parse(input, input.Input.AllMatched));
				} else if (input.Input ^ Utility.NumberP) {
					// The number token keeps both the value from EvalNumber and its source text.
					long v = Utility.EvalNumber(input.Input.AllMatched);
					phraseContents.Add(new LexNumber(v, input.Input.AllMatched, new Where.Location(input.UsedName, input.LineCount)));
					if (Verbose)
						System.Console.WriteLine("NUMBER: {0}", v);
				} else if (!LexicalOptions.ContainsKey('x') && input.Input ^ (Pattern.Is("<") & Pattern.Letter()).Test()) {
					phraseContents.Add(ParseWithXMLTemplate(input));
				} else if (input.Input ^ Pattern.Is("'")[0,1].Save("keywordizer") & Utility.NameP.Save("name")) {
					// A name may carry a leading quote. Known keywords are looked up first, and
					// the stropable table is consulted only when the quote is present; an unknown
					// name stays NAME with or without the quote.
					string v = input.Input["name"];
					string kind = "NAME";

					if (KeywordInfo.KnownKeywords.ContainsKey(v))
						kind = (string)KeywordInfo.KnownKeywords[v];
					else if (input.Input["keywordizer"] == "'"
									&& KeywordInfo.StropableKeywords.ContainsKey(v))
						kind = (string)KeywordInfo.StropableKeywords[v];

					// Both kinds end the current phrase; a DECLARATION then becomes the first
					// token of the next phrase, while a SEPARATOR is dropped.
					if (kind == "SEPARATOR" || kind == "DECLARATION") {
						if (phraseContents.Count > 0) {
							contents.Add(new LexPhrase(phraseContents, new Where.Location(input.UsedName, input.LineCount)));
							phraseContents = new ArrayList();
						}
					}
					if (kind == "SEPARATOR") {
						if (sepUsed == "")
							sepUsed = v;
						else if (sepUsed != v)
							Where.Location.Error("Mixed separators: " + sepUsed + " vs. " + v,
												 new Where.Location(input.UsedName, input.LineCount));
						if (Verbose)
							System.Console.WriteLine("{0}: open={1},sep={2}, @{3}:{4}", kind, LexOpener, v, input.UsedName, input.LineCount);
					} else {
						phraseContents.Add(MakeTextToken(kind, v, new Where.Location(input.UsedName, input.LineCount)));
						if (Verbose)
							System.Console.WriteLine("{0}: {1} @{2}:{3}", kind, v, input.UsedName, input.LineCount);
					}
				} else if (input.Input ^ Utility.CloserP) {
					if (phraseContents.Count > 0)
						contents.Add(new LexPhrase(phraseContents, new Where.Location(input.UsedName, input.LineCount)));
					// Only the openers ( [ { and their quoted forms are checked against the
					// closer; any other opener accepts whatever closer comes. At the top level a
					// closer is reported, yet it still ends the parse and becomes the group's
					// closer.
					if ((LexOpener == "(" || LexOpener == "'(")
							&& input.Input.AllMatched != ")"
						|| (LexOpener == "[" || LexOpener == "'[")
							&& input.Input.AllMatched != "]"
						|| (LexOpener == "{" || LexOpener == "'{")
							&& input.Input.AllMatched != "}")
						Where.Location.Error("Closer " + input.Input.AllMatched + " mismatches opener " + LexOpener,
											 new Where.Location(input.UsedName, openingLineCount),
											 new Where.Location(input.UsedName, input.LineCount));
					else if (LexOpener == "|-")
						Where.Location.Error("Unmatched closer " + input.Input.AllMatched,
											 new Where.Location(input.UsedName, input.LineCount));
					if (Verbose)
						System.Console.WriteLine("CLOSE: open={0},sep={1},close={2}, @{3}:{4}-{5}",
													LexOpener, sepUsed, input.Input.AllMatched, input.UsedName, openingLineCount, input.LineCount);
					return new LexGroup(contents, LexOpener, sepUsed, input.Input.AllMatched,
										new Where.Location(input.UsedName, openingLineCount, input.LineCount));
				} else if (input.Input ^ Pattern.Is("'")[0,1].Save("namizer") & Pattern.Is("\"")) {
					// A quote before the double quote makes the field a NAME. A string right after
					// an include or externalModule keyword takes that keyword as its kind, and the
					// keyword is removed from the phrase.
					ArrayList fieldContents = new ArrayList();
					string str = "";
					string fieldKind = "STRING";
					int openingLine = input.LineCount;
					if (input.Input["namizer"] == "'")
						fieldKind = "NAME";
					else if (phraseContents.Count > 0)
						if ((phraseContents[phraseContents.Count - 1] as LexicalToken).IsKeyword("include")
						 || (phraseContents[phraseContents.Count - 1] as LexicalToken).IsKeyword("externalModule")) {
							fieldKind = ((LexKeyword)phraseContents[phraseContents.Count - 1]).TextValue;
							phraseContents.RemoveAt(phraseContents.Count - 1);
						 }
					while (true) {
						// In the body, \" and \\ give the character, \{.} is consumed and adds
						// nothing, and \{ embeds a "{" group.
						if (input.Input ^ Pattern.NoneOf("\"\\\n\r")[1]) {
							str += input.Input.AllMatched;
						} else if (input.Input ^ Pattern.Is("\\") & Pattern.AnyOf(@"""\").Save("char")) {
							str += input.Input["char"];
						} else if (input.Input ^ Pattern.Is("\\{.}")) {
						} else if (input.Input ^ Pattern.Is("\\{")) {
							if (str != "") {
								fieldContents.Add(new LexString(str, new Where.Location(input.UsedName, input.LineCount)));
								str = "";
							}
							fieldContents.Add(Parse(input, "{"));
						} else if (input.Input ^ Pattern.Is("\\") & Pattern.AnyOf(" \t")[0] & Utility.EolP) {
							input.LineCount++;
						} else if (input.Input ^ Pattern.Is("\\+") & Pattern.AnyOf(" \t")[0]) {
							if (input.Input ^ Utility.EolP)
								input.LineCount++;

							while (true) {
								if (input.Input ^ (Pattern.NoneOf("\\\n\r")[1]
													| Pattern.Is("\\") & Pattern.Is("{").Not())) {
									str += input.Input.AllMatched;
								} else if (input.Input ^ Utility.EolP) {
									input.LineCount++;
									str += AppropriateEol(input.Input.AllMatched);
								} else if (input.Input ^ Pattern.Is("\\{.}")) {
									break;
								} else if (input.Input ^ Pattern.Is("\\{")) {
									if (str != "") {
										fieldContents.Add(new LexString(str, new Where.Location(input.UsedName, input.LineCount)));
										str = "";
									}
									fieldContents.Add(Parse(input, "{"));
								} else
									break;
							}
						} else if (input.Input ^ Pattern.Is("\\")) {
							// Any other backslash is kept as is.
							str += "\\";
						} else if (input.Input ^ (Pattern.Is("\"") | Utility.EolP | Pattern.Pos(-1))) {
							// At a closing quote or a line end, the line end is added and counted.
							// If whitespace and another quote follow, the string goes on, so "ab"
							// "cd" gives abcd and a string may continue at a quote on the next
							// line. A closed string not followed by whitespace ends at once. An
							// unclosed one that no quote follows is reported as missing its quote.
							bool terminated = (input.Input.AllMatched == "\"");
							if (input.Input.AllMatched ^ Utility.EolP) {
								input.LineCount++;
								str += AppropriateEol(input.Input.AllMatched);
							}
							if (input.Input ^ (Utility.EolP | Utility.WsP)[1])
								UpdateLineCount(input);
							else if (terminated)
								break;
							if (!(input.Input ^ Pattern.Is("\""))) {
								if ( !terminated )
									Where.Location.Error("Missing \" at end of string/name",
												 new Where.Location(input.UsedName, openingLine),
												 new Where.Location(input.UsedName, input.LineCount));
								break;
							}
						}
					}
					// Leftover text is added as a piece only when pieces already exist; a string
					// with no \{ groups keeps all its text in str.
					if ( fieldContents.Count > 0 && str != "" ) {
						fieldContents.Add(new LexString(str, new Where.Location(input.UsedName, input.LineCount)));
						str = "";
					}
					// Names and include or module paths are needed as plain text, so the text
					// pieces are joined back into str and any embedded group is reported.
					if (fieldKind != "STRING" && fieldContents.Count > 0) {
						bool allStrings = true;
						foreach (LexicalToken token in fieldContents)
							if (token is LexString)
								str += (token as LexString).TextValue;
							else if (token is LexNumber)
								str += ((char)(token as LexNumber).IntegerValue).ToString();
							else
								allStrings = false;
						if ( !allStrings )
							Where.Location.Error("Complex expression not allowed in compile-time string",
												 new Where.Location(input.UsedName, input.LineCount));
					}

					// After an include or externalModule path, whitespace and a following
					// separator keyword are consumed. That separator therefore neither ends the
					// current phrase nor is recorded for the group.
					if (fieldKind == "include" || fieldKind == "externalModule") {
						if (input.Input ^ Utility.WsP)
							UpdateLineCount(input);
						if (input.Input ^ Utility.NameP.Save("sep").Test()
									&& KeywordInfo.KnownKeywords.ContainsKey(input.Input["sep"])
									&& (string)KeywordInfo.KnownKeywords[input.Input["sep"]] == "SEPARATOR"
									&& input.Input ^ Utility.NameP) {}	// Skip
					}

					if (fieldKind == "STRING" && fieldContents.Count > 0) {
						phraseContents.Add(new LexComplexString(fieldContents, new Where.Location(input.UsedName, openingLine, input.LineCount)));
						if (Verbose)
							System.Console.WriteLine("COMPLEX STRING");
					} else if (fieldKind == "include") {
						bool repeated = false;
						bool conditional = false;
						bool template = false;
						// The path may start with ? (conditional) and then + (template):
						// "?+lib.txt" sets both and leaves "lib.txt". The history uses the
						// stripped path, and only a conditional include of a path seen before is
						// skipped; an unconditional one is read again.
						MatchingInput incPath = new MatchingInput(str);
						if (incPath ^ Pattern.Is("?")[0,1].Save("conditional") & Pattern.Is("+")[0,1].Save("template") & Pattern.Move()[1].Save("name")) {
							str = incPath["name"];
							template = (incPath["template"] == "+");
							conditional = (incPath["conditional"] == "?");
						}
						if (AlreadyIncluded.ContainsKey(str))
							repeated = conditional;
						else
							AlreadyIncluded[str] = true;

						if (Verbose)
							System.Console.WriteLine("{0}INCLUDE {1}{2}: \"{3}\"",
													 repeated ? "REPEATED " : "",
													 conditional ? "CONDITIONAL " : "",
													 template ? "TEMPLATE" : "CODE",
													 str );
						if ( ! repeated ) {
							System.IO.TextReader includeFile = null;
							string pref = "???";
							// Each prefix is tried in order by plain concatenation with the path,
							// so a prefix needs its own trailing separator. An IOException moves
							// on to the next prefix, and the bare path is tried last.
							for (int i = 0; i < IncludePrefixes.Count; i++) {
								try {
									pref = (string)IncludePrefixes[i];
									includeFile = new System.IO.FileInfo(pref + str).OpenText();
								} catch (System.IO.IOException) {
									includeFile = null;
								}
								if (includeFile != null)
									break;
							}
							if (includeFile == null)
								try {
									pref = "";
									includeFile = new System.IO.FileInfo(str).OpenText();
								} catch (System.IO.IOException) {
									includeFile = null;
								}
							if ( includeFile == null )
								Where.Location.Error("Can't find include file \""+str+"\"",
													 new Where.Location(input.UsedName, input.LineCount));
							else {
								// The file gets its own ScanningInfo, so its locations use its own
								// name and line numbers. A group's phrases are spliced into this
								// group after the pending phrase is closed. Any other result, such
								// as a template include with the 't' option, joins the current
								// phrase.
								LexicalToken included = Parse(includeFile, pref+str, template);
								includeFile.Close();
								if (included is LexGroup) {
									if (phraseContents.Count > 0) {
										contents.Add(new LexPhrase(phraseContents, included.Where));
										phraseContents = new ArrayList();
									}
									contents.AddRange((included as LexGroup).Tokens);
								} else
									phraseContents.Add(included);
							}
						}
					} else if (fieldKind == "externalModule") {
						if (Verbose)
							System.Console.WriteLine("externalModule \"{0}\"", str);
						// externalModule only registers the path with NetPathInfo and adds no
						// token.
						NetPathInfo.AddModuleMapping(str);
					} else {
						phraseContents.Add(MakeTextToken(fieldKind, str, new Where.Location(input.UsedName, openingLine, input.LineCount)));
						if (Verbose)
							System.Console.WriteLine(fieldKind+": \"{0}\"", str);
					}
				} else if (input.Input ^ Pattern.Move()) {
					// An unrecognised character is reported and skipped one at a time, so scanning
					// goes on.
					Where.Location.Error("Unrecognized character \"" + input.Input.AllMatched + "\"",
										 new Where.Location(input.UsedName, input.LineCount));
				} else {
					if (Verbose)
						System.Console.WriteLine("END");
					break;
				}
			}

			// At the end, the top level closes with "-|"; any other group is reported as unclosed
			// and returned with an empty closer.
			if (phraseContents.Count > 0)
				contents.Add(new LexPhrase(phraseContents, new Where.Location(input.UsedName, input.LineCount)));
			if (LexOpener == "|-") {
				if (Verbose)
					System.Console.WriteLine("TOP: open={0},sep={1}", LexOpener, sepUsed);
				return new LexGroup(contents, LexOpener, sepUsed, "-|",
										new Where.Location(input.UsedName, openingLineCount, input.LineCount));
			}
			Where.Location.Error("Missing close for opener: "+LexOpener,
								 new Where.Location(input.UsedName, openingLineCount, input.LineCount));
			if (Verbose)
				System.Console.WriteLine("UNCLOSED: {0}", LexOpener);
			return new LexGroup(contents, LexOpener, sepUsed, "",
								new Where.Location(input.UsedName, openingLineCount, input.LineCount));
		}
	}
}
