namespace NetPath {
  using System;

  using Utilities;
  using Where;

  using PatternMatching;

///
  ///Represents a .NET qualified name
  ///
  public class NetName {
    ///
    ///Boolean indicating if "class" is in the name.
    ///
    public bool HasClass;
    ///
    ///Boolean indicating if "valuetype" is in the name.
    ///
    public bool HasValueType;
    ///
    ///Boolean indicating if the name is an enum declaration.
    ///
    public bool IsEnum;
    ///
    ///Boolean indicating if "module" is in the name.
    ///
    public bool IsModule;
    ///
    ///Boolean indicating if the name can be boxed.
    ///
    public bool IsBoxable;
    ///
    ///The name of the secondary module in which the class is found.
    ///
    public string ModuleName;
    ///
    ///The name excepting prefixes like "class"
    ///
    public string Name;

    ///
    ///A pattern for matching a boxable thing.
    ///
    private static Pattern BoxableP = (Pattern.Is("int8")|Pattern.Is("int16")|
                                       Pattern.Is("int32")|Pattern.Is("int64")|
                                       Pattern.Is("bool")|Pattern.Is("char"))&
                                                                Pattern.Pos(-1);

    ///
    ///Construct a NetName by specifying name, and optional secondary module.
    ///
    public NetName(string m, string n) {
      HasClass = (m != null);
      HasValueType = false;
      IsEnum = false;
      IsModule = (HasClass && m != "mscorlib");
      IsBoxable = (!HasClass) && (n ^ BoxableP);
      ModuleName = m;
      Name = n;
    }

    ///
    ///Create a NetName by specifying a fully qualified path delimited with
    ///spaces.
    ///
    public NetName(string netPath) {
      MatchingInput i = new MatchingInput(netPath);
      HasClass = false;
      HasValueType = false;
      IsModule = false;
      IsBoxable = (netPath ^ BoxableP);
      ModuleName = null;
      Name = null;

      if(i ^ NetPathInfo.NetClassP) {
	HasClass = (i["netclassclass"] != "");
	IsEnum = (i["netclassenum"] != "");
	HasValueType = (i["netclassvaluetype"] != "") || IsEnum;
	Name = i["netclassname"];
	if(i["netclassattribute"] != "") {
	  IsModule = (i["netclassmodule"] != "");
	  ModuleName = i["netclassattrname"];
        }
        else if(NetPathInfo.ModuleMap.ContainsKey(i["netclassnamefirst"])) {
	  NetName another = (NetName)
                             NetPathInfo.ModuleMap[i["netclassnamefirst"]];
	  HasClass |= another.HasClass;
	  HasValueType |= another.HasValueType;
	  IsEnum |= another.IsEnum;
	  IsModule = another.IsModule;
	  ModuleName = another.ModuleName;
	  Name = another.Name + i["netclassnamerest"];
        }
      }
    }

    ///
    ///Cast a NetName to a string.
    ///
    public override string ToString() {
      return ((!HasClass) ? "" : "class ") +
             ((!HasValueType) ? "" : "valuetype ") +
             ((ModuleName == null) ? "" :
              "[" + ((!IsModule) ? "" : ".module ") + ModuleName + "]") +
             Name;
    }
  }
}
