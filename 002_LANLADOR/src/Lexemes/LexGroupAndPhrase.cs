using System;
using System.Collections;
using Utilities;
using Where;
using Syntax;

namespace Lexemes {
	public class LexGroup : LexGroupoid {
		
		public String Opener,
			Separator,
			Closer;
		public NameDefinition[] Names; //Synonyms and other names.
		public LexGroup(ArrayList q, String o, String s, String c, Location w)
			:base(q,w) {
			Opener = o;
			Separator = s;
			Closer = c;
			Names = new NameDefinition[0];
		}
		public LexicalToken this[int i, int j] {//Refers to tokens in an encapsulated LexPhrase
			get {
				if(i >= 0 && i < Tokens.Length) {
					LexPhrase p = (LexPhrase)(Tokens[i]);
					if(j >= 0 && j < p.Tokens.Length)
						return p.Tokens[j];
					}
				return DummyToken;
				}
			}
		public override String ToString() {
			String s = "GROUP,open=" + Opener + ",sep.=" + Separator + ",close=" + Closer + ",#tokens=" + Tokens.Length.ToString() + ",names=";
			foreach(NameDefinition f in Names)
				s += ("(" + f.ToString() + ")");
			return s + Where.ToString();
			}
		public LexGroup Join(LexicalToken other) {
			if(other != null)
				if(other is LexGroup) {
					LexGroup g = (LexGroup)other;
					if(Opener != g.Opener || (Separator != g.Separator && Separator != "" && g.Separator != "") || Closer != g.Closer)
						Location.Error("Attempt to join groups with different syntax", Where, g.Where);
					if(Separator == "")
						Separator = g.Separator;
					Append(g.Tokens);
					}
				else Embed(other);
			return this;
			}
		public void Embed(LexicalToken embedee) {
			LexicalToken[] kids = new LexicalToken[Tokens.Length + 1];
			Tokens.CopyTo(kids, 0);
			ArrayList phraseTokens = new ArrayList();
			phraseTokens.Add(embedee);
			kids[Tokens.Length] = new LexPhrase(phraseTokens, embedee.Where);
			Tokens = kids;
			}
		public override LexGroup MakeIntoGroup() {
			return this;
			}
		}
	public class LexPhrase : LexGroupoid {///A phrase is like a group, minus the syntactic vitamins.  Used by the parser to store unjustified statements and errors.
		public NameDefinition[] Names;
		public int Offset; //For efficiently examining "the rest of the phrase" after an element is popped off the stack.  (The same Tokens pointer as its parent)
		
		public NameDefinition BaseName; //Synonym that the phrase is associated to
		public bool IsOp; //(maintained by) BaseName != null && BaseName.IsOp
		public LexPhrase(ArrayList q, Location w)
			:base(q,w) {
			Names = new NameDefinition[0];
			Offset = 0;
			BaseName = null;
			IsOp = false;
			}
		
		//Constructor to create a fake LexPhrase
		public LexPhrase(LexicalToken t)
			: this(Utility.MakeArrayList(new object[]{t}), t.Where) { }
		
		public override String ToString() {
			String s = "PHRASE,#tokens=" + Tokens.Length.ToString();
			if(Offset > 0)
				s += (", offset=" + Offset.ToString());
			if(BaseName != null)
				s += (", basename=\"" + BaseName + "\"");
			if(IsOp)
				s += ", isop";
			return s + Where.ToString();
			}
		}
	}
