/*
 * Parses an external member prototype into kind flags, result and class types, member names and
 * argument types, and keeps static module mappings. The constructor matches the header in one
 * pattern sequence and then validates the combination by kind: new, cast, property, operator or
 * plain member. It then reads the argument list piece by piece from where the header match
 * stopped, checks property arity and rejects leftover text. Every problem is appended to
 * WrongnessInfo, and a non-null WrongnessInfo is reported through Where.Location.Error. NetClassP,
 * built once in the static constructor, is the type-name pattern shared by the constructor and
 * AddModuleMapping.
 */
using System;
using System.Collections;

using PatternMatching;

namespace NetPath
{
  public class NetPathInfo
  {
    /// <summary>
    /// Null when the prototype is valid; otherwise a comma-joined list of every problem found.
    /// </summary>
    public string WrongnessInfo;
    public bool IsNew;
    public bool IsCast;
    public bool IsVirtual;
    public bool IsProperty;
    public bool IsOperator;
    /// <summary>
    /// Set only for a valid set_ property, marking the member as an assignment target.
    /// </summary>
    public bool IsLhs;
    /// <summary>
    /// True for an Item property that takes an index: one argument for get_, two for set_.
    /// </summary>
    public bool IsIndexed;
    public NetName ResultType;
    public NetName ClassType;
    public string MemberName;
    public string UnpropertyName;
    public NetName[] ArgumentTypes;
    public static Pattern NetClassP;
    public static Hashtable AssemblyProperties;
    public static Hashtable ModuleMap;

    // Parse a prototype such as "virt void [mod]Ns.Class::Member(int32,string)"
    public NetPathInfo(string netPath)
    {
      WrongnessInfo = null;
      IsNew = false;
      IsCast = false;
      IsVirtual = false;
      IsProperty = false;
      IsOperator = false;
      IsIndexed = false;
      IsLhs = false;
      ResultType = null;
      ClassType = null;
      MemberName = null;
      UnpropertyName = null;
      ArgumentTypes = null;

      MatchingInput mi = new MatchingInput(netPath);
      // Matches the header left to right, each step consuming from mi. The keywords new, cast and
      // virt are each optional and count only when whitespace follows. Next come the result type,
      // the class type, an optional "::", an optional get_, set_ or op_ prefix, the bare name and
      // an optional "(". A missing part saves an empty string, which the checks below test; "new
      // void [m]Ns.C(int32)" saves an empty name.
      if (mi^Pattern.WhiteSpace()[0]
        &(Pattern.Is("new")&Pattern.WhiteSpace().Test())[0,1].Save("isnew")
        &Pattern.WhiteSpace()[0]
        &(Pattern.Is("cast")&Pattern.WhiteSpace().Test())[0,1].Save("iscast")
        &Pattern.WhiteSpace()[0]
        &(Pattern.Is("virt")&Pattern.WhiteSpace().Test())[0,1].Save("isvirt")
        &Pattern.WhiteSpace()[0]
        &NetClassP.Save("resulttype")
        &Pattern.WhiteSpace()[0]
        &NetClassP.Save("class")
        &Pattern.WhiteSpace()[0]
        &Pattern.Is("::")[0,1]
        &Pattern.WhiteSpace()[0]
        &(Pattern.Is("get_")|Pattern.Is("set_")|Pattern.Is("op_"))[0,1].Save("propname")
        &Pattern.NoneOf(" :(,)[]")[0].Save("name")
        &Pattern.WhiteSpace()[0]
        &Pattern.Is("(")[0,1].Save("open"))
      {
        IsNew = mi["isnew"] != "";
        IsVirtual = mi["isvirt"] != "";
        IsCast = mi["iscast"] != "";
        // An operator needs op_ plus a name, and a property needs get_ or set_ plus a name. A lone
        // prefix such as "get_" sets neither flag and is kept below as an ordinary member name.
        IsOperator = mi["propname"] == "op_" && mi["name"] != "";
        IsProperty = !IsOperator && mi["propname"] != "" && mi["name"] != "";
        ResultType = new NetName(mi["resulttype"]);
        ClassType = new NetName(mi["class"]);

        if (IsNew)
        {
          // A constructor must have a void result and an argument list, and may name only .ctor.
          // On failure the other kind flags are cleared, so the later steps treat the prototype as
          // a plain constructor.
          bool badNew = IsVirtual || IsProperty || IsCast || IsOperator
            || mi["resulttype"] != "void" || mi["open"] == ""
            || (mi["name"] != "" && mi["name"] != ".ctor");
          if (badNew)
          {
            WrongnessInfo = "if new";
            if (IsVirtual) WrongnessInfo += ", must be not virt";
            if (IsCast) WrongnessInfo += ", must be not cast";
            if (mi["propname"] != "" || mi["name"] != "") WrongnessInfo += ", must not have a member name";
            if (mi["resulttype"] != "void") WrongnessInfo += ", must have a void result type";
            if (mi["open"] == "") WrongnessInfo += ", must have an argument list";
            IsVirtual = false;
            IsCast = false;
            IsProperty = false;
            IsOperator = false;
          }
        }
        else if (IsCast)
        {
          if (IsVirtual || IsProperty || IsOperator || mi["open"] != "" || mi["name"] != "")
          {
            WrongnessInfo = "if cast";
            if (IsVirtual) WrongnessInfo += ", must be not virt";
            if (mi["propname"] != "" || mi["name"] != "") WrongnessInfo += ", must not have a member name";
            if (mi["open"] != "") WrongnessInfo += ", must not have an argument list";
            IsVirtual = false;
            IsProperty = false;
            IsOperator = false;
          }
        }
        else if (IsProperty)
        {
          // Clearing IsProperty here matters: the arity check further down reads
          // ArgumentTypes.Length, and ArgumentTypes stays null when there is no argument list.
          if (mi["open"] == "")
          {
            WrongnessInfo = "if prop, must have an argument list";
            IsProperty = false;
          }
        }
        else if (IsOperator)
        {
          if (mi["open"] == "")
          {
            WrongnessInfo = "if op, must have an argument list";
            IsOperator = false;
          }
        }
        else if (mi["propname"] == "" && mi["name"] == "")
        {
          WrongnessInfo = "if not new, then must have a member name";
        }

        if (mi["propname"] != "" || mi["name"] != "")
        {
          // MemberName keeps the prefix, while UnpropertyName drops it for properties and
          // operators. For example, get_Count gives "get_Count" and "Count"; for other members
          // both are the same.
          MemberName = mi["propname"] + mi["name"];
          UnpropertyName = (IsProperty || IsOperator) ? mi["name"] : MemberName;
        }
        else if (IsNew)
        {
          MemberName = ".ctor";
        }

        if (mi["open"] != "")
        {
          ArrayList argTypes = new ArrayList();
          // The match is used only to advance past whitespace, so its result is ignored; an
          // immediate ")" leaves the list empty.
          if (mi^Pattern.WhiteSpace()[0]) { }
          if (!(mi^Pattern.Is(")")))
          {
            while (true)
            {
              // Each argument must be a whole type name. Other text up to the next comma or
              // parenthesis is consumed only to quote it in the error, and parsing stops there.
              if (mi^NetClassP)
              {
                argTypes.Add(new NetName(mi.AllMatched));
              }
              else if (mi^Pattern.NoneOf(",)")[0])
              {
                WrongnessInfo = (WrongnessInfo == null ? "" : WrongnessInfo + ", ")
                  + "invalid external function argument: \"" + mi.AllMatched + "\"";
                break;
              }
              if (mi^Pattern.WhiteSpace()[0]) { }
              if (mi^Pattern.Is(")")) break;
              // Anything but "," after an argument stops the loop, including the end of input. So
              // "(int32" with no closing parenthesis is reported as a missing comma.
              if (!(mi^Pattern.Is(",")))
              {
                WrongnessInfo = (WrongnessInfo == null ? "" : WrongnessInfo + ", ") + "missing comma";
                break;
              }
              if (mi^Pattern.WhiteSpace()[1]) { }
            }
          }
          // An empty list becomes a zero-length array, so ArgumentTypes is null only when no "("
          // was present. ToString relies on this to print "()" or nothing.
          ArgumentTypes = new NetName[argTypes.Count];
          argTypes.CopyTo(ArgumentTypes, 0);
        }
        if (mi^Pattern.WhiteSpace()[0]) { }

        if (IsProperty)
        {
          int argCount = ArgumentTypes.Length;
          // A setter takes the assigned value, plus an index only for Item. For example,
          // set_Item(int32,string) is indexed with two arguments, while set_Count(int32) is not.
          if (mi["propname"] == "set_")
          {
            if (argCount == 0 || argCount > 2 || (argCount == 2 && UnpropertyName != "Item"))
            {
              WrongnessInfo = (WrongnessInfo == null ? "" : WrongnessInfo + ", ")
                + "for set property, must have one argument or be a two-argument indexer";
            }
            else
            {
              IsLhs = true;
              IsIndexed = argCount > 1;
            }
          }
          else if (argCount > 1 || (argCount == 1 && UnpropertyName != "Item"))
          {
            WrongnessInfo = (WrongnessInfo == null ? "" : WrongnessInfo + ", ")
              + "for get property, must have zero arguments or be a one-argument indexer";
          }
          else
          {
            IsIndexed = argCount > 0;
          }
        }

        // Leftover text is reported only when nothing else was wrong, since an earlier failure can
        // leave the rest of the input unread.
        if (WrongnessInfo == null && (mi^Pattern.NoneOf("")[1]))
        {
          WrongnessInfo = "unrecognized text: \"" + mi.AllMatched + "\"";
        }

        if (WrongnessInfo != null)
        {
          Console.WriteLine(">> netPath = \"{0}\"", netPath);
          Console.WriteLine(">> isnew = \"{0}\"", mi["isnew"]);
          Console.WriteLine(">> isvirt = \"{0}\"", mi["isvirt"]);
          Console.WriteLine(">> resulttype = \"{0}\"", mi["resulttype"]);
          Console.WriteLine(">> class = \"{0}\"", mi["class"]);
          Console.WriteLine(">> prop/opname = \"{0}\"", mi["propname"]);
          Console.WriteLine(">> name = \"{0}\"", mi["name"]);
          Console.WriteLine(">> open = \"{0}\"", mi["open"]);
          DisplayDetails("when found");
        }
      }
      else
      {
        WrongnessInfo = "bad overall syntax";
      }

      if (WrongnessInfo != null)
      {
        string message = "Invalid external prototype: \"" + netPath + "\" (" + WrongnessInfo + ")";
        Where.Location.Error(message);
        Console.WriteLine(">> " + message);
      }
    }

    static NetPathInfo()
    {
      ModuleMap = new Hashtable();
      AssemblyProperties = new Hashtable();
      // Matches a type name: optional class, valuetype or enum keywords, an optional bracketed
      // scope such as "[.module m]", then a dotted name. For example, "[mscorlib]System.String"
      // saves "mscorlib" as netclassattrname, "System." as netclassnamepath and "String" as
      // netclassnamelast.
      NetClassP = (Pattern.Is("class")&Pattern.WhiteSpace())[0,1].Save("netclassclass")
        &(Pattern.Is("valuetype")&Pattern.WhiteSpace())[0,1].Save("netclassvaluetype")
        &(Pattern.Is("enum")&Pattern.WhiteSpace())[0,1].Save("netclassenum")
        &Pattern.WhiteSpace()[0]
        &(Pattern.Is("[")&Pattern.Is(" ")[0]
          &(Pattern.Is(".module")&Pattern.WhiteSpace())[0,1].Save("netclassmodule")
          &Pattern.WhiteSpace()[0]
          &Pattern.NoneOf(" ]")[1].Save("netclassattrname")
          &Pattern.WhiteSpace()[0]
          &Pattern.Is("]"))[0,1].Save("netclassattribute")
        &Pattern.WhiteSpace()[0]
        &(Pattern.NoneOf(" :(,)[].{}")[0].Save("netclassnamefirst")
          &Pattern.NoneOf(" :(,)[]{}")[0].Save("netclassnamerest")).Test()
        &((Pattern.NoneOf(" :(,)[].{}")[0]&Pattern.Is("."))[0].Save("netclassnamepath")
          &Pattern.NoneOf(" :(,)[]{}")[1].Save("netclassnamelast")).Save("netclassname");
    }

    /// <summary>
    /// Constructors and casts, which have no UnpropertyName, give just the class name. Members add
    /// their unprefixed name, so a get_Count property and a plain Count member yield the same name.
    /// </summary>
    public string Name
    {
      get
      {
        if (UnpropertyName != null)
        {
          return ClassType.Name + "." + UnpropertyName;
        }
        return ClassType.Name;
      }
    }

    // Either "assembly {properties}" or a class name mapped by its last name part
    public static void AddModuleMapping(string mapping)
    {
      MatchingInput mi = new MatchingInput(mapping);
      // The properties text runs from "{" to the final "}", and the saved text includes both
      // braces. A "}" that still has text after it counts as content, so nested braces stay
      // inside.
      if (mi^NetClassP.Save("assembly")&Pattern.WhiteSpace()[0]
        &(Pattern.Is("{")&(Pattern.NoneOf("}")[1]|Pattern.Is("}")&Pattern.NoneOf("").Test())[0]&Pattern.Is("}")).Save("properties"))
      {
        AssemblyProperties[mi["assembly"]] = mi["properties"];
      }
      else if (mi^NetClassP&Pattern.Pos(-1))
      {
        // The whole mapping must be one type name. It is keyed by its last segment, so a later
        // mapping ending in the same segment replaces this one.
        ModuleMap[mi["netclassnamelast"]] = new NetName(mapping);
      }
      else
      {
        Where.Location.Error("Invalid module mapping: \"" + mapping + "\"");
      }
    }

    public override string ToString()
    {
      // Rebuilds a prototype in the form the constructor reads, but without the new, cast and virt
      // keywords. The argument list appears whenever ArgumentTypes is non-null, even if it is
      // empty.
      string result = ResultType.ToString() + " " + ClassType.ToString();
      if (MemberName != null)
      {
        result += "::" + MemberName;
      }
      if (ArgumentTypes != null)
      {
        result += "(";
        for (int n = 0; n < ArgumentTypes.Length; ++n)
        {
          if (n > 0) result += ",";
          result += ArgumentTypes[n].ToString();
        }
        result += ")";
      }
      return result;
    }

    public void DisplayDetails(string title)
    {
      Console.WriteLine(">> ***** NetPathInfo ({0}) *****", title);
      Console.WriteLine(">> NetPathInfo = \"{0}\"", ToString());
      Console.WriteLine(">> IsNew = {0}", IsNew);
      Console.WriteLine(">> IsCast = {0}", IsCast);
      Console.WriteLine(">> IsVirtual = {0}", IsVirtual);
      Console.WriteLine(">> IsProperty = {0}", IsProperty);
      Console.WriteLine(">> IsOperator = {0}", IsOperator);
      Console.WriteLine(">> IsLhs = {0}", IsLhs);
      Console.WriteLine(">> IsIndexed = {0}", IsIndexed);
      Console.WriteLine(">> ResultType = " + ResultType.ToString());
      Console.WriteLine(">> ClassType = " + ClassType.ToString());
      if (MemberName == null) Console.WriteLine(">> MemberName = null");
      else Console.WriteLine(">> MemberName = \"{0}\"", MemberName);
      if (UnpropertyName == null) Console.WriteLine(">> UnpropertyName = null");
      else Console.WriteLine(">> UnpropertyName = \"{0}\"", UnpropertyName);
      if (ArgumentTypes == null) Console.WriteLine(">> args = null");
      else Console.WriteLine(">> #args = {0}", ArgumentTypes.Length);
    }
  }
}
