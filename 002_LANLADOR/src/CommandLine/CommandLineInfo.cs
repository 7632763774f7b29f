using System;
using System.Collections;
using System.IO;

using PatternMatching;

namespace CommandLine {

public class CommandLineInfo
{
public string[] NamedKeys, NamedValues, UnnamedValues, TrailingValues;
/*
	Input format, one item per line:
		# comment
		name=value or name:value (optionally after '/', '-' or '--')
			-> sets name = value (repeated names are joined with ';')
		name	-> sets name
		=value or :value	-> unnamed value
		any other line	-> unnamed value
*/
public CommandLineInfo(TextReader inputText)
{
	var named = new Hashtable();
	var unnamed = new ArrayList();
	var input = new MatchingInput(inputText);

	while(true) {
		if(input ^ ((Pattern.Is("#") & Pattern.NoneOf("\r\n")[0])
			| Pattern.AnyOf("\r\n"))[1]) {}
		if(input ^ (
			(Pattern.Is("/") | Pattern.Is("-")[1, 2])[0, 1]
			& (Pattern.Letter())[1].Save("name")
			& Pattern.AnyOf(":=")
			& Pattern.NoneOf("\r\n")[0].Save("value"))) {
			if(named.ContainsKey(input["name"])) {
                    named[input["name"]] = 
                        named[input["name"]] + ";" + input["value"];
                } else 
                    named[input["name"]] = input["value"];
		} else if(input ^ (
			(Pattern.Is("/") | Pattern.Is("-")[1, 2])[0, 1]
			& (Pattern.Letter())[1].Save("name")
			& ((Pattern.AnyOf("\r\n")) | Pattern.Pos(-1)))) {
			if(named.ContainsKey(input["name"]) == false)
                    named[input["name"]] = "";
		} else if(input ^ (
			(Pattern.Is("/") | Pattern.Is("-")[1, 2])[0, 1]
			& Pattern.AnyOf(":=")
			& Pattern.NoneOf("\r\n")[0].Save("value"))) {
			unnamed.Add(input["value"]);
		} else if(input ^ Pattern.NoneOf("\r\n")[1].Save("value")) {
			unnamed.Add(input["value"]);
		} else
			break;
	}
	Populate(named, unnamed, null);
}

public CommandLineInfo(string[] args)
{
	var named = new Hashtable();
	var unnamed = new ArrayList();
	ArrayList trailing = null;

	foreach(string arg in args) {
		var input = new MatchingInput(arg);
		if(trailing != null) {
			trailing.Add(arg);
		} else if(input ^ (Pattern.Is("-")[1, 2]) & Pattern.Pos(-1)) {
			trailing = new ArrayList();
		} else if(input ^ Pattern.AnyOf("/-").Test()) {
			while(true) {
			if(input ^ ((Pattern.Is("/") | Pattern.Is("-")[1, 2])
			& ((Pattern.Letter())[1]
			| Pattern.AnyOf("?") & (Pattern.Letter())[0]
			| (Pattern.AnyOf(":=")).Test()).Save("name")
			& ((Pattern.AnyOf(":=") & Pattern.Move()[0].Save("value")
			| (((Pattern.Digit())[1]
		| Pattern.AnyOf("+-?"))[0, 1].Save("value"))
			& ((Pattern.Pos(-1))
			| (Pattern.AnyOf("/-") &
				((Pattern.Letter()) | Pattern.Is("?"))).Test()))))) {
			if(input["name"] == "")
                            {unnamed.Add(input["value"]); break;}
			string name = input["name"].ToLower();
			if(named.ContainsKey(name)) {
                            named[name] = named[name] + ";" + input["value"];
                        } else 
				named[name] = input["value"];
			} else {
			if(input ^ Pattern.Move())
				Console.WriteLine("ERROR: Unrecognized command line item: {0}", arg);
                        break;
			}
			}
		} else {
			unnamed.Add(arg);
		}
	}
	Populate(named, unnamed, trailing);
}

public int Count {
  get { return NamedValues.Length; }
}

public string this[string name] {
  get {
     for(int n = 0; n < NamedKeys.Length; n++)
        if(name == NamedKeys[n]) return NamedValues[n];
     return "";
  }
}

public string this[int n] {
  get {
     if(n < 0 || n >= NamedValues.Length) return "";
     return NamedValues[n];
  }
}

public bool IsYes(string name, bool omittedIsYes)
{
	if(ContainsKey(name)) {
		string value = this[name];
		return value != "-" && value != "0";
	}
	return omittedIsYes;
}

public long AsInt64(string name, long defaultValue)
{
	if(ContainsKey(name)) {
		string value = this[name];
		if((new MatchingInput(value)) ^ (Pattern.AnyOf("0123456789")[1]
			& Pattern.NoneOf("").Not())) {
			return Convert.ToInt64(value);
		}
	}
	return defaultValue;
}

public long AsInt64(string name)
{
	return AsInt64(name, long.MaxValue);
}

public bool ContainsKey(string name) {
  for(int n = 0; n < NamedKeys.Length; n++)
     if(name == NamedKeys[n]) return true;
   return false;
}

// parse option letters, each optionally followed by a number, '-' or '+'

static public Hashtable ParseOptions(string options)
{
	var list = new Hashtable();

	var input = new MatchingInput(options.ToLower());
	while(true) {
		if(input ^ (Pattern.Letter().Save("c") & Pattern.Digit()[1].Save("n"))) {
			// a letter followed by a decimal number
			// the option char and its number

			list[input["c"][0]] = input["n"];
		} else if(input ^ (Pattern.Letter().Save("c") & Pattern.Is("-"))) {
			// a letter followed by a minus

			// remove any old value
			list.Remove(input["c"][0]);
		} else if(input ^ (Pattern.Letter().Save("c") & (Pattern.Is("+")[0, 1]))) {
			// a letter optionally followed by a plus

			// set the option with an empty value
			list[input["c"][0]] = "";
		} else {
			if(!(input ^ Pattern.Move()))
				break;
		}
	}

	return list;
}

public void MergeIn(CommandLineInfo c)
{
	string[] names = new string[NamedKeys.Length + c.NamedKeys.Length];
	string[] values = new string[NamedValues.Length + c.NamedValues.Length];

        NamedKeys.CopyTo(names, 0);
        c.NamedKeys.CopyTo(names, NamedKeys.Length);
        NamedValues.CopyTo(values, 0);
        c.NamedValues.CopyTo(values, NamedValues.Length);
        NamedKeys = names;
        NamedValues = values;

	string[] unnamed = new string[UnnamedValues.Length + c.UnnamedValues.Length];

        UnnamedValues.CopyTo(unnamed, 0);
        c.UnnamedValues.CopyTo(unnamed, UnnamedValues.Length);
        UnnamedValues = unnamed;

	if(c.TrailingValues != null) {
		if(TrailingValues != null) {
			string[] trailing
				= new string[TrailingValues.Length + c.TrailingValues.Length];

                        TrailingValues.CopyTo(trailing, 0);
                        c.TrailingValues.CopyTo(trailing, TrailingValues.Length);

			TrailingValues = trailing;
		} else {
			TrailingValues = c.TrailingValues;
		}
	}
}

void Populate(Hashtable named, ArrayList unnamed, ArrayList trailing)
{
	int n = 0;
	NamedKeys = new string[named.Count];
	NamedValues = new string[named.Count];
	foreach (string aName in named.Keys) {
		NamedKeys[n] = aName;
		NamedValues[n] = (string) named[aName];
		n++;
	}
	UnnamedValues = new string[unnamed.Count];
	unnamed.CopyTo(UnnamedValues);
	if(trailing == null) {
		TrailingValues = null;
	} else {
		TrailingValues = new string[trailing.Count];
		trailing.CopyTo(TrailingValues);
	}
}

public void Display()
{
	Console.WriteLine("# Command-line arguments:");
	for(int n = 0; n < NamedKeys.Length; n++) {
		Console.WriteLine("  /{0}={1}", NamedKeys[n], NamedValues[n]);
	}
	for(int n = 0; n < UnnamedValues.Length; n++) {
		Console.WriteLine("  /{0}={1}", n + 1, UnnamedValues[n]);
	}
	if(TrailingValues == null) {
		Console.WriteLine("  # no trailing arguments");
	} else {
		Console.WriteLine("  -");
		for(int n = 0; n < TrailingValues.Length; n++) {
			Console.WriteLine("  /{0}={1}", n + 1, TrailingValues[n]);
		}
	}
}

}

}
