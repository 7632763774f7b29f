/*
 * Operand with no data that prints as nil and renders as an empty Nil element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatNilArg: FlatArg
{
   public FlatNilArg(Location w) : base(w) 
   { }
   public override String ToString()
   {
      return "nil"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<Nil/>" );
   }
}
}
