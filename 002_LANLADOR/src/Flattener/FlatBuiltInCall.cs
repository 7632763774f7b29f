/*
 * Action that calls an external built-in named by a prototype string, and counts that call's
 * arguments by pattern matching on the same string.
 */
using System;
using System.IO;
using Utilities;

namespace Flattener 
{
using Where;
using PatternMatching;
public class FlatBuiltInCall: FlatAction
{
   public String FnName;
   public FlatArg Argument;
   public int ArgCount;
   public FlatBuiltInCall(String n,FlatArg arg,Location w) : base(w) 
   { 
      FnName = n;   
      Argument = arg;
      ArgCount = 0;
      // ArgCount stays 0 unless the first test succeeds; after that, each successful segment match
      // adds one, a failed match ends the loop, and the loop repeats while the comma test
      // succeeds.
      MatchingInput m = new MatchingInput(n);
      if (m ^ Pattern.NoneOf("(")[0] & Pattern.Is("("))
      {
	 do  
	 {
            if (m ^ Pattern.NoneOf("),")[1])
	    {
	       ArgCount ++;
	    }
	    else
	    {
	       break;
	    }
         } while (m ^ Pattern.Is(","));
      }
   }
   public override String ToString()
   {
      return Utility.QuoteString(FnName) + " {" + Argument.ToString() + "} # " + ArgCount.ToString() + " args"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<BuiltInCall fn=\"{0}\">", Utility.XMLEscape(FnName) );
      Argument.RenderXML(outp);
      outp.WriteLine( "</BuiltInCall>" );
   }
}
}
