/*
 * Operand for no value; FlatObject uses it as the empty result that DiscardResult skips, and it
 * clears Contextual.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatVoidArg: FlatArg
{
   public FlatVoidArg(Location w) : base(w) 
   {
      Contextual = false;
   }
   public override String ToString()
   {
      return "void";
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<Void/>" );
   }
}


}
