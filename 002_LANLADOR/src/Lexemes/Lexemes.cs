using System;
using System.IO;
using System.Collections;

using Where;
using Syntax;
using PatternMatching;

namespace Lexemes {

// this is the structure of input text
public class  LexicalToken
{
public Location Where;

public LexicalToken(Location w) {Where = w;}

public virtual void Display(int indent, TextWriter w) {
	for(int n = 0; n < indent; n++) w.Write("  ");
	w.WriteLine(ToString());
}

public virtual bool IsKeyword(string value) {return false;}

public override string ToString() {
    return "LEXTOKEN" + Where.ToString();
}

public virtual LexGroup MakeIntoGroup() {
    ArrayList x = new ArrayList();
    x.Add(this);
    LexPhrase t = new LexPhrase(x, Where);
    x = new ArrayList();
    x.Add(t);
    return new LexGroup(x, "|-", "", "-|", Where);
}

}

public class  LexText : LexicalToken
{
public string TextValue;

public LexText(string v, Location w) : base(w) {TextValue = v;}
}

public class  LexKeyword : LexText
{
public LexKeyword(string v, Location w) : base(v, w)
{
}

public override string ToString() {
	return "KEYWORD=\"" + TextValue + "\"" + Where.ToString();
}

public override bool IsKeyword(string value) {
	return value == TextValue;
}

}

public class  LexSeparator : LexText
{
public LexSeparator(string v, Location w) : base(v, w)
{
}

public override string ToString() {
	return "SEPARATOR=\"" + TextValue + "\"" + Where.ToString();
}

}

public class  LexString : LexText
{
public LexString(string v, Location w) : base(v, w)
{
}

public override string ToString() {
	return "STRING=\"" + TextValue + "\"" + Where.ToString();
}

}

public class  LexComplexString : LexicalToken
{
public LexicalToken[] Tokens;

public LexComplexString(ArrayList v, Location w) : base(w)
{
	Tokens = new LexicalToken[v.Count];
	v.CopyTo(Tokens, 0);
}

public override string ToString() {
        return "COMPLEXSTRING, size="
		+ Tokens.Length.ToString();
}

public override void Display(int indent, TextWriter w) {
	base.Display(indent, w);
	foreach (LexicalToken a in Tokens)
		a.Display(indent + 1, w);
}

}

public class  LexName : LexText
{
public LexName(string v, Location w) : base(v, w)
{
}

public override string ToString() {
	return "NAME=\"" + TextValue + "\"" + Where.ToString();
}

}

public class  LexNumber : LexText
{
public long IntegerValue;

public LexNumber(long v, string r, Location w) : base(r, w)
{
	IntegerValue = v;
}

public override string ToString() {
	return "NUMBER=" + IntegerValue + "(" + TextValue + ")" + Where.ToString();
}

}

public class  LexGroupoid : LexicalToken
{
public LexicalToken[] Tokens;
public LexicalToken DummyToken;

public LexGroupoid(ArrayList q, Location w) : base(w)
{
	Tokens = new LexicalToken[q.Count];
	q.CopyTo(Tokens);
	DummyToken = new LexicalToken(w);
}

public LexicalToken this[int i] {
	get {
		if(i >= 0 && i < Tokens.Length)
			return Tokens[i];
		return DummyToken;
	}
}

public override void Display(int indent, TextWriter w) {
	base.Display(indent, w);
	foreach (LexicalToken a in Tokens)
		a.Display(indent + 1, w);
}

public void Append(LexicalToken[] otherTokens) {
	LexicalToken[] newTokens
		= new LexicalToken[Tokens.Length + otherTokens.Length];
	Tokens.CopyTo(newTokens, 0);
	otherTokens.CopyTo(newTokens, Tokens.Length);
	Tokens = newTokens;
}

}

}
