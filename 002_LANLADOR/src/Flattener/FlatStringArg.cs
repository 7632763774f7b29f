/*
 * String literal operand that clears Contextual, prints quoted through Utility.QuoteString and
 * renders its XML-escaped text inside a String element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
using Utilities;
public class FlatStringArg: FlatArg
{
   public String Text;
   public FlatStringArg(String s,Location w) : base(w) 
   { 
      Text = s;
      Contextual = false;
   }
   public override String ToString()
   {
      return Utility.QuoteString(Text);
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<String>{0}</String>", Utility.XMLEscape(Text) );
   }
}
}
