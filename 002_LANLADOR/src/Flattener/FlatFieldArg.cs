/*
 * Operand that selects a named field of another operand; it prints as operand.name with the name
 * passed through Utility.QuoteName, and the XML-escaped name becomes the selector attribute.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
using Utilities;
public class FlatFieldArg: FlatArg
{
   public FlatArg Expr;
   public String Name;
   public FlatFieldArg(FlatArg a,String n,Location w) : base(w) 
   { 
      Expr = a; Name = n;
   }
   public override String ToString()
   {
      return Expr.ToString() + "." + Utility.QuoteName(Name); 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<Field selector=\"{0}\">", Utility.XMLEscape(Name) );
      Expr.RenderXML(outp);
      outp.WriteLine( "</Field>" );
   }
}
}
