/*
 * Operand for a frame's result; it prints as frameResult and renders as an empty FrameResult
 * element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatFrameResultArg: FlatArg
{
   public FlatFrameResultArg(Location w) : base(w) 
   { }
   public override String ToString()
   {
      return "frameResult"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<FrameResult/>" );
   }
}
}
