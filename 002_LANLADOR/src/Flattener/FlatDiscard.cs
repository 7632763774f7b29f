/*
 * Action that drops a value; FlatObject.DiscardResult adds one when the latest result is not void,
 * and the dropped operand is nested inside a Discard element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatDiscard: FlatAction
{
   public FlatArg Argument;
   public FlatDiscard(FlatArg a,Location w) : base(w) 
   { 
      Argument = a;
   }
   public override String ToString()
   {
      return "# discard: " + Argument.ToString(); 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<Discard>" );
      Argument.RenderXML(outp);
      outp.WriteLine( "</Discard>" );
   }
}
}
