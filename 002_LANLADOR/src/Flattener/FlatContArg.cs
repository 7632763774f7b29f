/*
 * Operand with no data that prints as contArg and renders as an empty ContArg element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatContArg: FlatArg
{
   public FlatContArg(Location w) : base(w) 
   { }
   public override String ToString()
   {
      return "contArg"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<ContArg/>" );
   }
}
}
