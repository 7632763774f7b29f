/*
 * Turns the lexer's nested token groups into a tree of SynExpr nodes by recursive descent. Parse
 * builds a ParserInfo from an option string and hands the outermost group to ParseGroup, which
 * works in two passes: GatherOneDef first records each def of the group in a new name table, and
 * then each phrase is parsed with ParseDef or ParseExpr. ParseExpr reads a prefix expression, then
 * loops over postfix forms and infix operators, and passes operator chains to
 * ParseOperatorExpression, which follows the NextOp tables that GatherOneDef built. The option
 * letters change the output: 'a' wraps bodies in a returnFrom call, and 'o' turns operator calls
 * and argument bindings into nested one-argument forms.
 */
using System;
using System.Collections;
using Where;
using Lexemes;
using Syntax;
using LexPatterns;
using CommandLine;
using Utilities;

namespace Parser
{
	public class ParserInfo
	{
		/// <summary>
		/// Holds the option letters parsed from the constructor's string; the code only tests
		/// whether a key is present ('v', 'a', 'o').
		/// </summary>
		private Hashtable ParserOptions;

		public ParserInfo (string opts)
		{
			ParserOptions = CommandLineInfo.ParseOptions (opts);
			// This assigns a static field, so it affects every NameDefinition and not just this
			// parser.
			NameDefinition.Verbose = ParserOptions.ContainsKey ('v');
		}

		public static SynExpr Parse (LexicalToken g, string options)
		{
			ParserInfo p = new ParserInfo (options);
			ParserState s0 = new ParserState ();

			// The token is made into a group so that top-level defs go through the same
			// def-gathering pass as any block.
			return p.ParseGroup (g.MakeIntoGroup (), s0);
		}

		/// <summary>
		/// Parses each phrase of a group as its own expression, in a child state scoped to that
		/// phrase; a token that is not a LexPhrase fails the cast.
		/// </summary>
		private ArrayList MakeExprList (LexicalToken[] tokens, ParserState s)
		{
			ArrayList exprs = new ArrayList ();
			LexPhrase e;

			foreach (LexicalToken token in tokens) {
				e = (LexPhrase)token;
				exprs.Add (ParseExpr (new ParserState (s, e)));
			}

			return exprs;
		}

		/// <summary>
		/// An empty list gives SynNil at w, a single expression is returned as it is, and two or
		/// more become a SynDo sequence.
		/// </summary>
		private SynExpr MakeExprSequence (ArrayList exprs, Location w)
		{
			if (exprs.Count == 0)
				return new SynNil (w);
			if (exprs.Count == 1)
				return (SynExpr)exprs [0];
			return new SynDo (exprs, w);
		}

		private SynExpr ParseFunction (string name, ParserState s0)
		{
			// Parameters go into a cloned environment, so they are visible in the body but never
			// in the caller's state.
			ParserState s = s0.CloneEnv ();
			// formals ends up as a string for {x} or '{x}, as a string array for (a, b), or as
			// null for a continuation without a single name.
			object formals = new string[0];
			bool isCont = false;
			if (s ^ LexPat.IsGroup (new string[]{"{", "'{"})) {
				LexGroup nameGroup = (LexGroup)s [0];
				string justOneName = null;
				isCont = nameGroup.Opener == "'{";
				if (nameGroup.Tokens.Length == 1) {
					ParserState sTest = new ParserState (s, (LexPhrase)nameGroup.Tokens [0]);
					// Only a phrase that is exactly one name counts as the single parameter; for a
					// continuation, the contArg keyword alone is also accepted without an error.
					if (sTest ^ LexPat.IsName () & LexPat.Pos (-1)) {
						justOneName = ((LexName)sTest [0]).TextValue;
					} else if (isCont && !(sTest ^ LexPat.IsKeyword ("contArg").Test () & LexPat.Pos (-1))) {
						Location.Error ("Must be one name in cont '{} def", nameGroup.Where);
					}
				}
				if (justOneName != null) {
					s.Env [justOneName] = new NameDefinition (justOneName, nameGroup.Where);
					formals = justOneName;
				} else if (isCont) {
					formals = null;
				} else {
					Location.Error ("Must be one name in fn {} def", nameGroup.Where);
				}
			} else if (s ^ LexPat.IsGroup (new string[]{"("})) {
				LexGroup nameGroup = (LexGroup)s [0];
				string[] names = ParseNameGroup (nameGroup);
				foreach (string n in names)
					s.Env [n] = new NameDefinition (n, nameGroup.Where);
				formals = names;
			} else {
				Location.Error ("Missing {}, () or '{} in fn/cont definition", s.Where ());
				return new SynNil (s.Where ());
			}
			SynExpr e;
			// ':' starts the body, while another parameter group instead makes a nested function,
			// so (a){b}: e yields a function that returns a function; continuations cannot nest
			// this way.
			if (s ^ LexPat.IsKeyword (":"))
				e = ParseExpr (s);
			else if (!isCont && (s ^ LexPat.IsGroup (new string[]{ "(", "{", "'{" }).Test ()))
				e = ParseFunction (name, s);
			else {
				Location.Error ("Missing : in fn/cont def", s.Where ());
				e = new SynNil (s.Where ());
			}
			// Continuations return before the 'a' wrapping, so returnFrom is applied only to
			// functions.
			if (isCont)
				return new SynCont (name, (string)formals, e, e.Where);
			if (ParserOptions.ContainsKey ('a'))
				e = WrapInReturnFrom (e);
			if (formals is string)
				return new SynFunction (name, (string)formals, e, e.Where);
			else
				return new SynFunction (name, (string[])formals, e, e.Where);
		}

		/// <summary>
		/// For example, two indices in [...] give "2item" and three in '[...] give "3additem";
		/// because the count is part of the name, indexers of different arity are distinct names.
		/// </summary>
		private string MakeIndexerName (int argCount, bool isSpecial)
		{
			return argCount.ToString () + (isSpecial ? "additem" : "item");
		}

		private SynFnCall MakeIndexerCall (SynExpr expr, LexGroup g, ParserState s)
		{
			string indexerName = MakeIndexerName (g.Tokens.Length, g.Opener == "'[");
			SynExpr methNameExpr;
			// With no target (a bare [..] in prefix position), the indexer is looked up as a name;
			// otherwise it becomes a field of the indexed expression.
			if (expr == null)
				methNameExpr = new SynName (indexerName, g.Where);
			else
				methNameExpr = new SynField (expr, indexerName, g.Where);
			return new SynFnCall (indexerName, methNameExpr, new SynTuple (MakeExprList (g.Tokens, s), g.Where), g.Where);
		}

		private SynExpr ParsePrefixExpression (ParserState s)
		{
			Location w = s.Where ();
			// A parameter group followed by ':' marks a function or continuation literal, which is
			// parsed without a name.
			if (s ^ ((LexPat.IsGroup (new string[]{ "(", "{" }) [1] & LexPat.IsGroup (new string[]{ "'{" }) [0, 1] | LexPat.IsGroup (new string[]{ "'{" })) & LexPat.IsKeyword (":")).Test ())
				return ParseFunction (null, s);
			if (s ^ LexPat.IsName ()) {
				string name = ((LexName)s [0]).TextValue;
				// Defs of the enclosing groups were added to the environment in their first pass,
				// so a name may be used before its def.
				if (!s.Env.ContainsKey (name)) {
					Location.Error ("Undefined name: \"" + name + '"', w);
					return new SynNil (w);
				}
				NameDefinition nd = (NameDefinition)s.Env [name];
				// A key that maps to null yields SynNil without any further error.
				if (nd == null)
					return new SynNil (w);
				// A name with no left argument but a right argument is a prefix operator; at the
				// end of the phrase it falls through and is treated as a plain name.
				if (nd.LeftArg.Precedence < 0 && nd.RightArg.Precedence >= 0 && !(s ^ LexPat.Pos (-1)))
					return ParseOperatorExpression (nd, null, s);
				// SelfDefinition is null for a later part of a multi-part operator that is not a
				// complete name on its own.
				if (nd.SelfDefinition == null) {
					Location.Error ("Name \"" + name + "\" can't be used stand-alone", w);
					return new SynNil (w);
				}
				// An AutoOperator name is called at once with a nil argument instead of being
				// referenced as a value.
				if (nd.AutoOperator)
					return new SynFnCall (nd.Name, new SynName (nd, w), new SynNil (w), w);
				return new SynName (nd, w);
			} else if (s ^ LexPat.IsNumber ())
				return new SynNumber (((LexNumber)s [0]).IntegerValue, w);
			else if (s ^ LexPat.IsString ())
				return new SynString (((LexString)s [0]).TextValue, w);
			else if (s ^ LexPat.IsComplexString ())
				return ParseComplexString ((LexComplexString)s [0], s);
			else if (s ^ LexPat.IsGroup (new string[]{ "{", "|-" }))
				return ParseGroup ((LexGroup)s [0], s);
			else if (s ^ LexPat.IsGroup (new string[]{ "(" })) {
				LexicalToken[] tokens = ((LexGroup)s [0]).Tokens;
				// An empty () reports an error but still yields SynNil through MakeExprSequence.
				if (tokens.Length == 0)
					Location.Error ("Erroneously empty expression list.", w);
				return MakeExprSequence (MakeExprList (tokens, s), w);
			} else if (s ^ LexPat.IsGroup (new string[]{ "'(" }))
				return new SynTuple (MakeExprList (((LexGroup)s [0]).Tokens, s), w);
			else if (s ^ LexPat.IsGroup (new string[]{ "[", "'[" }))
				return MakeIndexerCall (null, (LexGroup)s [0], s);
			else if (s ^ LexPat.IsGroup (new string[]{ "'{" })) {
				LexGroup cs = (LexGroup)s [0];
				if (cs.Tokens.Length == 0)
					return new SynComplexResult (w);
				return new SynAddToComplex (MakeExprSequence (MakeExprList (cs.Tokens, s), w), w);
			} else if (s ^ LexPat.IsKeyword ("self"))
				return new SynSelf (s.Self, w);
			else if (s ^ LexPat.IsKeyword ("throw"))
				return new SynThrow (w);
			else if (s ^ LexPat.IsKeyword ("contArg"))
				return new SynContArg (w);
			else if (s ^ LexPat.IsKeyword ("nil"))
				return new SynNil (w);
			else if (s ^ LexPat.IsKeyword ("exceptionHandler"))
				return new SynExceptionHandler (w);
			else if (s ^ LexPat.IsKeyword ("catch")) {
				string n = null;
				if (s ^ LexPat.IsName ()) {
					n = ((LexName)s [0]).TextValue;
					// The catch variable is put into s.Env for the handler body; a bare throw
					// keyword in this position is consumed and leaves the name null.
					s.Env [n] = new NameDefinition (n, s.Where ());
				} else if (s ^ LexPat.IsKeyword ("throw")) {
				}
				if (s ^ LexPat.IsKeyword (":"))
					return new SynCatch (null, ParseExpr (s), n, w);
				else {
					Location.Error ("Missing \":\" in \"catch\": " + s [0].ToString ());
					return new SynNil (w);
				}
			} else if (s ^ LexPat.IsKeyword ("ccallWithEH"))
				return new SynCCallWithEH (ParseExpr (s), w);
			else if (s ^ LexPat.Move ()) {
				Location.Error ("Invalid token (prefix): " + s [0].ToString ());
				return new SynNil (w);
			}
			Location.Error ("Expression with nothing in it", w);
			return new SynNil (w);
		}

		private SynExpr ParseExpr (ParserState s)
		{
			ArrayList exprs = new ArrayList ();
			// The outer loop normally runs once. It repeats only when a stray name stops the
			// postfix loop, in which case the error is reported and the rest is parsed as a
			// further expression of the same sequence.
			do {
				SynExpr result = ParsePrefixExpression (s);
				bool wasBackedUp = false;
				for (;;)
					if (s ^ LexPat.IsKeyword (".") & (LexPat.IsName () | LexPat.IsNumber ()))
						result = new SynField (result, ((LexText)s [1]).TextValue, result.Where);
					else if (s ^ LexPat.IsKeyword (".") & LexPat.IsKeyword ("exceptionHandler"))
						result = new SynExceptionHandler (result, result.Where);
					else if (s ^ LexPat.IsName ()) {
						// Infix operators are stored under "$" plus their name, so a plain name
						// that is not an infix operator ends this expression.
						string opName0 = "$" + ((LexName)s [0]).TextValue;
						if (!s.Env.ContainsKey (opName0)) {
							wasBackedUp = true;
							s.Scanner.Backup ();
							break;
						}
						NameDefinition op1 = (NameDefinition)s.Env [opName0];
						// If the enclosing context binds tighter than this operator's left side
						// (for example, state precedence 5 against left precedence 3), the name is
						// pushed back for the outer call to consume.
						if (s.Precedence > op1.LeftArg.Precedence) {
							s.Scanner.Backup ();
							break;
						}
						result = ParseOperatorExpression (op1, result, s);
					} else if (s ^ LexPat.IsGroup (new string[]{"{"})) {
						LexGroup g = (LexGroup)s [0];
						// callName holds the function name only for a direct call of a named
						// function, and is null otherwise.
						string callName = result is SynName ? ((SynName)result).NameInfo.Name : null;
						ArrayList argList = MakeExprList (g.Tokens, s);
						// An empty {} passes one nil argument, so f{} is a one-argument call.
						if (argList.Count == 0)
							argList.Add (new SynNil (g.Where));
						// A string literal in call position names an external built-in rather than
						// a function value.
						if (result is SynString) {
							if (argList.Count != 1)
								Location.Error ("No more than 1 argument allowed in {...} with external function", g.Where);
							result = new SynBuiltInCall (((SynString)result).Text, MakeExprSequence (argList, g.Where), g.Where);
						} else if (argList.Count == 1)
							result = new SynFnCall (callName, result, (SynExpr)argList [0], result.Where);
						else {
							// Three or more arguments are reported as an error, and only the first
							// two are passed.
							if (argList.Count != 2)
								Location.Error ("No more than 2 arguments allowed in {...}: ...", g.Where);
							result = new SynFnCall (callName, result, (SynExpr)argList [0], (SynExpr)argList [1], result.Where);
						}
					} else if (s ^ LexPat.IsGroup (new string[]{"'{"})) {
						LexGroup g = (LexGroup)s [0];
						ArrayList argList = MakeExprList (g.Tokens, s);
						if (argList.Count == 0)
							argList.Add (new SynNil (g.Where));
						if (argList.Count == 1)
							result = new SynCCall (result, (SynExpr)argList [0], result.Where);
						else if (argList.Count == 2)
							result = new SynCCall (result, (SynExpr)argList [0], (SynExpr)argList [1], result.Where);
						else {
							// More than two arguments are reported and then sequenced into a
							// single argument.
							Location.Error ("No more than 2 arguments allowed in '{...}", g.Where);
							result = new SynCCall (result, MakeExprSequence (argList, g.Where), result.Where);
						}
					} else if (s ^ LexPat.IsGroup (new string[]{ "[", "'[" }))
						result = MakeIndexerCall (result, (LexGroup)s [0], s);
					else if (s ^ LexPat.IsGroup (new string[]{"("})) {
						LexGroup g = (LexGroup)s [0];
						string callName = result is SynName ? ((SynName)result).NameInfo.Name : null;
						SynExpr arglist = new SynTuple (MakeExprList (g.Tokens, s), g.Where);
						if (result is SynString)
							result = new SynBuiltInCall (((SynString)result).Text, arglist, g.Where);
						else
							result = new SynFnCall (callName, result, arglist, g.Where);
					} else if (s ^ LexPat.IsGroup (new string[]{"'("})) {
						LexGroup g = (LexGroup)s [0];
						Location.Error ("'( found in infix position", g.Where);
					} else {
						// Any other token ends the expression; if the Pos(-1) check fails, tokens
						// remain and the outer loop parses them as another expression.
						wasBackedUp = !(s ^ LexPat.Pos (-1));
						break;
					}
				exprs.Add (result);
				if (!wasBackedUp)
					break;
				Location.Error ("Not all expr used up: " + s.Next () + " (assuming a separator found)", s.Where ());
			} while (true);
			// Only a top-level expression (precedence 0 or below) reports leftovers; nested
			// operator arguments leave them to their caller.
			if (s.Precedence <= 0 && (s ^ LexPat.Move ().Test ()))
				Location.Error ("Not all expr used up: " + s [0].ToString (), s.Where ());
			// exprs has at least one entry here, because each pass of the loop adds one.
			return MakeExprSequence (exprs, ((SynExpr)exprs [0]).Where);
		}

		/// <summary>
		/// Parses a possibly multi-part operator that starts at op0, with expr0 as its
		/// already-parsed left operand, or null for a prefix operator. Each part's right argument
		/// is parsed, and then the following name or group is looked up in that part's NextOp table
		/// to move to the next part. The last part reached supplies the SelfDefinition that names
		/// the whole call.
		/// </summary>
		public SynExpr ParseOperatorExpression (NameDefinition op0, SynExpr expr0, ParserState s)
		{
			NameDefinition op = op0;
			NameDefinition selfOp = op.SelfDefinition;
			ArrayList argList = new ArrayList ();
			Location w;
			if (expr0 != null) {
				// A thunk argument is wrapped in a parameterless function, so the operator
				// receives it unevaluated.
				if (op.LeftArg.IsThunk)
					argList.Add (new SynFunction (op.Name + "(left arg)", expr0, expr0.Where));
				else
					argList.Add (expr0);
				w = expr0.Where;
			} else
				w = s.Where ();
			for (;;) {
				if (op.RightArg.Precedence < 0)
					break;
				SynExpr arg = null;
				string opName0 = null;
				// Right precedence 0 means the argument must be a bracket group, whose opener and
				// closer (for example "$()") select the next part.
				if (op.RightArg.Precedence == 0)
					if (s ^ LexPat.IsGroup ()) {
						LexGroup g = (LexGroup)s [0];
						opName0 = '$' + g.Opener + g.Closer;
						if (op.NextOp.ContainsKey (opName0)) {
							if (g.Tokens.Length == 0)
								Location.Error ("Erroneously empty operator argument.", w);
							arg = MakeExprSequence (MakeExprList (g.Tokens, s), s.Where ());
						} else {
							s.Scanner.Backup ();
							Location.Error ("Wrong operator right-hand argument group:" + g.Opener + g.Closer, s.Where ());
						}
					} else
						Location.Error ("Operator right-hand argument must be group", s.Where ());
				if (arg == null)
					arg = ParseExpr (new ParserState (s, Math.Max (s.Precedence, op.RightArg.Precedence)));
				if (op.RightArg.IsThunk)
					arg = new SynFunction (op.Name + "(right arg)", arg, arg.Where);
				argList.Add (arg);
				// A group argument has already chosen the next part; otherwise a following name is
				// checked as the next part.
				if (opName0 == null) {
					if (op.NextOp.Count == 0)
						break;
					if (s ^ LexPat.IsName ())
						opName0 = '$' + ((LexName)s [0]).TextValue;
					else
						break;
				}
				// An unknown next part is pushed back for the caller and ends the operator.
				if (!op.NextOp.ContainsKey (opName0)) {
					s.Scanner.Backup ();
					break;
				}
				op = (NameDefinition)op.NextOp [opName0];
				selfOp = op.SelfDefinition;
			}
			// Stopping on a part with no SelfDefinition means the operator is incomplete; the
			// arguments are still returned as a sequence, so parsing can go on.
			if (selfOp == null) {
				Location.Error ("Part of " + op0.Name + " expression missing.", w);
				return MakeExprSequence (argList, w);
			}
			// With 'o', arguments are applied one at a time: for arguments a and b, the tree is
			// call(call(op, a), b).
			if (ParserOptions.ContainsKey ('o')) {
				SynExpr result = new SynName (selfOp, w);
				foreach (SynExpr e in argList) {
					result = new SynFnCall (selfOp.Name, result, e, w);
				}
				return result;
			}
			// Without 'o', one call passes all the arguments as a single tuple.
			return new SynFnCall (selfOp.Name, new SynName (selfOp, w), new SynTuple (argList, w), w);
		}

		/// <summary>
		/// Returns one name per phrase; a phrase that is not a single name gets the positional
		/// fallback from Utility.TupleFieldName, counted from 1.
		/// </summary>
		public string[] ParseNameGroup (LexGroup t)
		{
			string[] result = new string[t.Tokens.Length];
			for (int i = 0; i < result.Length; i++) {
				LexicalToken[] l2 = ((LexPhrase)t [i]).Tokens;
				if (l2.Length == 1 && l2 [0] is LexName)
					result [i] = ((LexName)l2 [0]).TextValue;
				else {
					Location.Error ("Function argument should be just a name", t.Where);
					result [i] = Utility.TupleFieldName (i + 1);
				}
			}
			return result;
		}

		/// <summary>
		/// Parses an optional bracketed argument descriptor next to a def name: a precedence number
		/// or an empty group, then an optional argument name, then an optional () marker. Anything
		/// that does not fit backs up the scanner and returns the default NamePart.
		/// </summary>
		public NamePart ParseNamePart (ParserState s0, bool isLeft)
		{
			if (!(s0 ^ LexPat.IsGroup ("[", 1, 1)))
				return new NamePart ();
			LexGroup g = (LexGroup)s0 [0];
			ParserState s = new ParserState (s0, (LexPhrase)g.Tokens [0]);
			long prec = 0;
			string group = "";
			if (s ^ LexPat.IsNumber ())
				prec = Math.Max (((LexNumber)s [0]).IntegerValue, 2);
			else if (s ^ LexPat.IsGroup (0, 0)) {
				LexGroup g1 = (LexGroup)s [0];
				if (isLeft) {
					Location.Error ("Can't use " + g1.Opener + g1.Closer + " as precedence in left-hand argument", s.Where ());
					prec = 2;
				} else
					group = g1.Opener;
			} else {
				s0.Scanner.Backup ();
				return new NamePart ();
			}
			bool exprp = false;
			string nameOp = null;
			if (s ^ LexPat.IsName ())
				nameOp = ((LexName)s [0]).TextValue;
			if (s ^ LexPat.IsGroup ("(", 0, 0))
				exprp = true;
			// Any extra token means this was not a descriptor, and the scanner is backed up.
			if (s ^ LexPat.Move ()) {
				s0.Scanner.Backup ();
				return new NamePart ();
			}
			return new NamePart (prec, group, exprp, nameOp);
		}

		/// <summary>
		/// Builds a SynFrame for a complex string. Defs inside its embedded groups are gathered
		/// first; then literal pieces and expressions are each appended through SynAddToComplex,
		/// and a final SynComplexResult gives the frame's value.
		/// </summary>
		private SynExpr ParseComplexString (LexComplexString t0, ParserState s0)
		{
			Hashtable envNew = new Hashtable ();
			foreach (LexicalToken t in t0.Tokens) {
				if (t is LexGroup) {
					foreach (LexicalToken t1 in ((LexGroup)t).Tokens) {
						LexPhrase p = (LexPhrase)t1;
						if (p [0].IsKeyword ("def"))
							GatherOneDef (envNew, p, s0);
					}
				}
			}
			ArrayList defs = new ArrayList ();
			ArrayList body = new ArrayList ();
			SynFrame selfF = new SynFrame (new ArrayList (), null, null, t0.Where);
			ParserState s = s0.CloneEnv ();
			foreach (NameDefinition n in envNew.Values) {
				s.Env [n.Name] = n;
			}
			foreach (LexicalToken t in t0.Tokens) {
				SynExpr item = null;
				if (t is LexString)
					item = new SynString (((LexString)t).TextValue, t.Where);
				else if (t is LexGroup) {
					ArrayList args = new ArrayList ();
					foreach (LexicalToken token in ((LexGroup)t).Tokens) {
						LexPhrase p = (LexPhrase)token;
						// A def takes the expressions seen before it in the same group as its
						// BodyPart. When GatherOneDef left BaseName null, the phrase is parsed as
						// an ordinary expression instead.
						if (p [0].IsKeyword ("def") && p.BaseName != null) {
							defs.Add (ParseDef (s, p, args));
							args = new ArrayList ();
						} else
							args.Add (ParseExpr (new ParserState (s, p)));
					}
					if (args.Count > 0)
						item = MakeExprSequence (args, t.Where);
				} else
					item = ParsePrefixExpression (new ParserState (s, new LexPhrase (t)));
				if (item != null)
					body.Add (new SynAddToComplex (item, item.Where));
			}
			body.Add (new SynComplexResult (t0.Where));
			selfF.AddDefs (defs);
			selfF.Expr = MakeExprSequence (body, t0.Where);
			return selfF;
		}

		/// <summary>
		/// Parses a block into a SynFrame that holds its defs, its trailing body sequence and an
		/// optional atEnd part.
		/// </summary>
		private SynExpr ParseGroup (LexGroup t0, ParserState s0)
		{
			Hashtable envNew = new Hashtable ();
			// The first pass collects every def name before any body is parsed, so a use may come
			// before its definition within the group.
			foreach (LexPhrase t in t0.Tokens) {
				if (t [0].IsKeyword ("def"))
					GatherOneDef (envNew, t, s0);
				else if (t [0].IsKeyword ("atEnd"))
					t.Offset = 1;
			}
			ArrayList defs = new ArrayList ();
			ArrayList body = new ArrayList ();
			ArrayList bodyAtEnd = null;
			ParserState restS = s0.CloneEnv ();
			// The new frame becomes restS.Self, so self inside this group refers to it.
			restS.Self = new SynFrame (new ArrayList (), null, null, t0.Where);
			foreach (NameDefinition n in envNew.Values) {
				restS.Env [n.Name] = n;
			}
			foreach (LexPhrase t in t0.Tokens) {
				ParserState s = new ParserState (restS, t);
				// Once atEnd has been seen, every later phrase, defs included, is parsed as an
				// expression of the atEnd part.
				if (bodyAtEnd != null)
					bodyAtEnd.Add (ParseExpr (s));
				else if (t [0].IsKeyword ("def") && t.BaseName != null) {
					// The expressions since the previous def are handed to this def and then
					// cleared, so body finally keeps only the expressions after the last def.
					defs.Add (ParseDef (s, t, body));
					body = new ArrayList ();
				} else if (t [0].IsKeyword ("atEnd")) {
					bodyAtEnd = new ArrayList ();
					if (t.Tokens.Length > 1)
						bodyAtEnd.Add (ParseExpr (s));
				} else
					body.Add (ParseExpr (s));
			}
			restS.Self.AddDefs (defs);
			// With no trailing expressions, Expr is left unset.
			if (body.Count > 0)
				restS.Self.Expr = MakeExprSequence (body, t0.Where);
			if (bodyAtEnd != null) {
				if (bodyAtEnd.Count > 0)
					restS.Self.AtEnd = MakeExprSequence (bodyAtEnd, ((SynExpr)bodyAtEnd [0]).Where);
				else
					restS.Self.AtEnd = new SynNil (t0.Where);
			}
			return restS.Self;
		}

		/// <summary>
		/// Parses the right-hand side of a def whose header GatherOneDef has already read into
		/// phrase.BaseName and phrase.Names. The body is wrapped in functions for indexer
		/// parameters and for argument bindings, and BodyPart (the expressions before the def) is
		/// put in front of it in a sequence.
		/// </summary>
		private SynDef ParseDef (ParserState s0, LexPhrase phrase, ArrayList BodyPart)
		{
			SynExpr body;
			bool bodyStarts = false;
			ArrayList bindings = new ArrayList ();
			ParserState s = new ParserState (s0, phrase);
			// Env is cloned, so the argument names bound here stay local to this def.
			s.Env = (Hashtable)s0.Env.Clone ();
			// For def op, arguments are not bound by name, so only * or no name is accepted.
			if (phrase.IsOp) {
				if (phrase.Names [0].LeftArg.ArgName != null && phrase.Names [0].LeftArg.ArgName != "*")
					Location.Error ("def operator arg name must be * or absent, but it's " + Utility.QuoteName (phrase.Names [0].LeftArg.ArgName), phrase.Where);
				foreach (NameDefinition n in phrase.Names)
					if (n.RightArg.ArgName != null && n.RightArg.ArgName != "*")
						Location.Error ("def operator arg name must be * or absent, but it's " + Utility.QuoteName (n.RightArg.ArgName), phrase.Where);
			} else {
				// Ordinary defs bind the left argument name first and then each part's right
				// argument name, in order.
				if (phrase.Names [0].LeftArg.ArgName != null)
					bindings.Add (phrase.Names [0].LeftArg.ArgName);
				foreach (NameDefinition n in phrase.Names)
					if (n.RightArg.ArgName != null)
						bindings.Add (n.RightArg.ArgName);
				foreach (string argName in bindings)
					s.Env [argName] = new NameDefinition (argName, s.Where ());
			}
			// A [...] or '[...] group lists indexer parameters, each of which must be a single
			// name.
			if (s ^ LexPat.IsGroup (new string[]{ "[", "'[" })) {
				LexGroup indexParams = (LexGroup)s [0];
				ArrayList names = new ArrayList ();
				foreach (LexicalToken token in indexParams.Tokens) {
					LexPhrase param = (LexPhrase)token;
					if (param.Tokens.Length == 1 && param.Tokens [0] is LexName) {
						string n = ((LexName)param.Tokens [0]).TextValue;
						names.Add (n);
						s.Env [n] = new NameDefinition (n, param.Tokens [0].Where);
					} else
						Location.Error ("Non-name in " + indexParams.Opener + "] indexer definition list", indexParams.Where);
				}
				if (s ^ LexPat.IsKeyword (":"))
					body = ParseExpr (s);
				else {
					body = ParseFunction (phrase.BaseName.Name, s);
					bodyStarts = true;
				}
				string[] l = new string[names.Count];
				names.CopyTo (l);
				if (ParserOptions.ContainsKey ('a') && !bodyStarts) {
					body = WrapInReturnFrom (body);
					bodyStarts = true;
				}
				if (!phrase.IsOp)
					body = new SynFunction (phrase.BaseName.Name, l, body, body.Where);
				phrase.BaseName.AutoOperator = false;
			} else if (s ^ LexPat.IsKeyword (":")) {
				body = ParseExpr (s);
				// The body of an AutoOperator name becomes a parameterless function, which
				// ParsePrefixExpression calls with a nil argument.
				if (phrase.BaseName.AutoOperator && !phrase.IsOp) {
					if (ParserOptions.ContainsKey ('a')) {
						body = WrapInReturnFrom (body);
						bodyStarts = true;
					}
					body = new SynFunction (phrase.BaseName.Name, body, body.Where);
				}
			} else if (s ^ (LexPat.Pos (-1) | LexPat.IsName ("="))) {
				if (s ^ LexPat.Pos (-1))
					body = new SynNil (s.Where ());
				else
					body = ParseExpr (s);
				ArrayList l = new ArrayList ();
				l.Add (body);
				body = new SynTuple (l, s.Where ());
				body = new SynBuiltInCall ("new void class [.module aflruntime.netmodule]LanladorRuntime.LanladorRefValue(object)", body, body.Where);
				phrase.BaseName.AutoOperator = false;
				if (phrase.IsOp)
					Location.Error ("Can't use a ref as the RHS of a def operator", phrase.Where);
			} else if (s ^ LexPat.IsGroup ().Test ()) {
				// A group right after the header makes the body a function, parsed as in a fn
				// literal.
				body = ParseFunction (phrase.BaseName.Name, s);
				bodyStarts = true;
				if (phrase.BaseName.AutoOperator && !phrase.IsOp)
					body = new SynFunction (phrase.BaseName.Name, body, body.Where);
			} else {
				if (s ^ LexPat.Move ())
					Location.Error ("Misformed definition: " + s [0].ToString (), s.Where ());
				else
					Location.Error ("Misformed definition: missing rhs", s.Where ());
				body = new SynNil (s.Where ());
				phrase.BaseName.AutoOperator = false;
			}
			// Argument bindings become function parameters. With 'o', one single-parameter
			// function per binding is nested from the last one outward, so bindings x, y give
			// fn(x){fn(y){body}}; otherwise a single function takes all of them.
			if (bindings.Count > 0) {
				if (ParserOptions.ContainsKey ('a') && !bodyStarts)
					body = WrapInReturnFrom (body);
				if (ParserOptions.ContainsKey ('o'))
					for (int i = bindings.Count - 1; i >= 0; i--)
						body = new SynFunction (phrase.BaseName.Name + "(op" + (string)bindings [i] + ")", (string)bindings [i], body, body.Where);
				else {
					string[] l2 = new string[bindings.Count];
					bindings.CopyTo (l2, 0);
					body = new SynFunction (phrase.BaseName.Name + "(op)", l2, body, body.Where);
				}
			}
			// BodyPart is cloned so that the caller's list is left unchanged; the def's value is
			// then a sequence that ends in body.
			if (BodyPart.Count > 0) {
				ArrayList l = (ArrayList)BodyPart.Clone ();
				l.Add (body);
				body = MakeExprSequence (l, s.Origin);
			}
			return new SynDef (phrase.BaseName, body, s.Origin);
		}

		/// <summary>
		/// Builds a call, recorded under the name returnFrom, whose callee is an object made by a
		/// runtime built-in constructor and whose argument is expr wrapped in a parameterless
		/// function.
		/// </summary>
		public SynExpr WrapInReturnFrom (SynExpr expr)
		{
			return new SynFnCall ("returnFrom", new SynBuiltInCall ("new void class [.module aflruntime.netmodule]LanladorRuntime.LanladorReturnFrom0()", new SynNil (expr.Where), expr.Where), new SynFunction ("returnFrom(arg)", expr, expr.Where), expr.Where);
		}

		/// <summary>
		/// First-pass reading of a def header. It records the declared name or operator in names,
		/// links the parts of a multi-part operator through NextOp, and stores IsOp, Offset,
		/// BaseName and Names in the phrase for ParseDef. For example, def foo: ... gives the key
		/// "foo", while a name plus with a left and a right argument stores the part as "$plus" and
		/// the complete name as "$plus$".
		/// </summary>
		public void GatherOneDef (Hashtable names, LexPhrase phrase, ParserState s0)
		{
			ParserState s = new ParserState (s0, phrase);
			if (!(s ^ LexPat.IsKeyword ("def")))
				Location.Error ("Missing def keyword", phrase.Where);
			if (s ^ LexPat.IsKeyword ("op"))
				phrase.IsOp = true;
			// This offset lies after the keywords; the indexer branch keeps it, which leaves the
			// [..] group for ParseDef.
			phrase.Offset = s.Scanner.Cursor;
			NamePart declStart = ParseNamePart (s, true);
			if (s ^ LexPat.IsName ()) {
				string nameOpName = null;
				// A missing left descriptor (negative precedence) makes the name a prefix form.
				bool startPrefixOp = declStart.Precedence < 0;
				bool endInfixOp = false;
				ArrayList newOps = new ArrayList ();
				string opName;
				NamePart nc;
				NameDefinition opDef;
				do {
					// A left descriptor of precedence 0 means the part is named by its group, as
					// opener plus closer.
					if (declStart.Precedence == 0)
						opName = declStart.Opener + declStart.Closer;
					else
						opName = ((LexName)s [0]).TextValue;
					nc = ParseNamePart (s, false);
					endInfixOp = nc.Precedence < 0;
					nc.OpName = opName;
					// Every part gets a "$" key except the first part of a prefix form; "$" keys
					// are the form that ParseExpr and ParseOperatorExpression look up.
					if (nameOpName != null || !startPrefixOp)
						opName = '$' + opName;
					if (nameOpName == null)
						nameOpName = nc.OpName;
					else
						nameOpName += opName;
					opDef = new NameDefinition (opName, declStart, nc, phrase [0].Where);
					opDef.SelfDefinition = null;
					newOps.Add (opDef);
					declStart = nc.RightForm ();
				} while (!(endInfixOp || s ^ LexPat.Pos (-1) || nc.Precedence > 0 && !(s ^ LexPat.IsName ())));
				// The full name gets "$" at the front when there is a left argument and at the end
				// when there is a right one; foo, with neither, stays "foo".
				nameOpName = (startPrefixOp ? "" : "$") + nameOpName + (!endInfixOp ? "$" : "");
				NameDefinition curOpDef = null;
				foreach (NameDefinition n1 in newOps) {
					NameDefinition n0 = n1;
					// The first part is shared with any earlier def of the same key, so defs with
					// a common first part extend a single NextOp tree.
					if (curOpDef == null) {
						if (names.ContainsKey (n0.Name))
							n0 = (NameDefinition)names [n0.Name];
						else
							names [n0.Name] = n0;
					} else {
						if (curOpDef.NextOp.ContainsKey (n0.Name))
							n0 = (NameDefinition)curOpDef.NextOp [n0.Name];
						else
							curOpDef.NextOp [n0.Name] = n0;
						// Later parts are also copied into names when absent, so their keys exist
						// in the environment.
						if (!names.ContainsKey (n0.Name))
							names [n0.Name] = n0.Clone ();
					}
					curOpDef = n0;
				}
				// A key that is already present without a SelfDefinition was placed there as a
				// part and now becomes a complete definition itself; one that is already complete
				// is a redeclaration.
				if (names.ContainsKey (nameOpName)) {
					NameDefinition ndef = (NameDefinition)names [nameOpName];
					if (ndef.SelfDefinition != null)
						Location.Error ("Redeclaration of \"" + nameOpName + '"', ndef.Where, s.Origin);
					else
						ndef.SelfDefinition = ndef;
				} else
					names [nameOpName] = new NameDefinition (nameOpName, s.Origin);
				curOpDef.SelfDefinition = (NameDefinition)names [nameOpName];
				// A single-part prefix name without arguments becomes AutoOperator when it is
				// followed by an empty [ group or declared with op.
				if (startPrefixOp && endInfixOp && newOps.Count == 1)
					if ((s ^ LexPat.IsGroup ("[", 0, 0)) || phrase.IsOp)
						curOpDef.SelfDefinition.AutoOperator = true;
				// Offset moves past the header, so ParseDef starts at the right-hand side.
				phrase.Offset = s.Scanner.Cursor;
				phrase.BaseName = curOpDef.SelfDefinition;
				phrase.Names = new NameDefinition[newOps.Count];
				newOps.CopyTo (phrase.Names);
			} else if (declStart.Precedence < 0 && (s ^ LexPat.IsGroup (new string[]{ "[", "'[" }))) {
				LexGroup indexParams = (LexGroup)s [0];
				// A def [a, b] declares the indexer "2item", the same name that MakeIndexerCall
				// produces for two indices.
				string nameOpName = MakeIndexerName (indexParams.Tokens.Length, indexParams.Opener == "'[");
				if (names.ContainsKey (nameOpName)) {
					NameDefinition ndef = (NameDefinition)names [nameOpName];
					if (ndef.SelfDefinition != null)
						Location.Error ("Redeclaration of \"" + nameOpName + '"', ndef.Where, s.Origin);
					else
						ndef.SelfDefinition = ndef;
				} else
					names [nameOpName] = new NameDefinition (nameOpName, s.Origin);
				phrase.BaseName = (NameDefinition)names [nameOpName];
				phrase.Names = new NameDefinition[]{ phrase.BaseName };
			} else {
				Location.Error ("Missing name following \"def\"", s.Origin);
				// Offset 0 marks a header with no name, and BaseName stays unset, so ParseGroup
				// parses the phrase as an expression.
				phrase.Offset = 0;
			}
		}
	}
}
