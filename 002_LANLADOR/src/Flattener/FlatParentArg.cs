/*
 * Operand that reaches an enclosing frame by level count: 0 prints self, 1 prints parent and 3
 * prints parent[3], while the XML always carries the number.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatParentArg: FlatArg
{
   public int Levels;
   public FlatParentArg(int n,Location w) : base(w) 
   { 
      Levels = n; 
   }
   public override String ToString()
   {
      if (Levels == 0)
	 return "self";
      else
      if (Levels == 1)
	 return "parent";
      else
	 return "parent[" + Levels.ToString() + "]"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<Parent levels=\"{0}\"/>", Levels );
   }

}
}
