/*
 * Base for operands used by actions; Contextual starts true, and the number, string and void
 * argument types clear it.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatArg: FlatBase
{
   public Boolean Contextual;
   public FlatArg(Location w) : base(w) 
   { 
      Contextual = true;
   }
   public override String ToString()
   {
      return "FLATARG";
   }
   public virtual void RenderXML(TextWriter outp)
   {
      outp.Write( "<Arg/>" );
   }
}
}
