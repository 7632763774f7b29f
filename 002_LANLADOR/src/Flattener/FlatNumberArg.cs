/*
 * Integer literal operand holding a 64-bit value; it clears Contextual and writes the decimal
 * value both as text and inside a Number element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatNumberArg: FlatArg
{
   public long IntegerValue;
   public FlatNumberArg(long n,Location w) : base(w) 
   { 
      IntegerValue = n;
      Contextual = false;
   }
   public override String ToString()
   {
      return IntegerValue.ToString();
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<Number>{0}</Number>", IntegerValue );
   }
}
}
