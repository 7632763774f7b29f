/*
 * Operand for the value produced by a built-in call; it prints as builtInResult and renders as an
 * empty element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatBuiltInResultArg: FlatArg
{
   public FlatBuiltInResultArg(Location w) : base(w) 
   { }
   public override String ToString()
   {
      return "builtInResult"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<BuiltInResult/>" );
   }
}
}
