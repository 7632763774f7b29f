/*
 * Operand with no data that prints as throw and renders as an empty Throw element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatThrowArg: FlatArg
{
   public FlatThrowArg(Location w) : base(w) 
   { }
   public override String ToString()
   {
      return "throw";
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<Throw/>" );
   }
}
}
