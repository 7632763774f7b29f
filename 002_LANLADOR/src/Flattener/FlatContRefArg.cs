/*
 * Operand that names a continuation by its label, as FlatCont creates it; it prints as cont: plus
 * the label, e.g. cont:C4.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatContRefArg: FlatArg
{
   public String Label;
   public FlatContRefArg(String l,Location w) : base(w) 
   { 
      Label = l;
   }
   public override String ToString()
   {
      return "cont:" + Label; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<ContRef label=\"{0}\"/>", Label );
   }
}
}
