/*
 * Operand with no data that prints as done and renders as an empty Done element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatDoneArg: FlatArg
{
   public FlatDoneArg(Location w) : base(w) 
   { }
   public override String ToString()
   {
      return "done"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<Done/>" );
   }

}
}
