/*
 * Operand for an exception handler, either the bare handler when Expr is null or one reached
 * through another operand.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatExceptionHandlerArg: FlatArg
{
   public FlatArg Expr;
   public FlatExceptionHandlerArg(Location w) : base(w) 
   {
      Expr = null;
   }
   public FlatExceptionHandlerArg(FlatArg e,Location w) : base(w) 
   {
      Expr = e;
   }
   public override String ToString()
   {
      // A null Expr gives exceptionHandler; otherwise an Expr printing as parent gives
      // parent.'exceptionHandler, and the XML nests Expr inside the element.
      if (Expr == null)
	 return "exceptionHandler";
      else
	 return Expr.ToString() + ".'exceptionHandler";
   }
   public override void RenderXML(TextWriter outp)
   {
      if (Expr == null)
      {
	 outp.Write( "<ExceptionHandler/>" );
      }
      else
      {
	 outp.Write( "<ExceptionHandler>" );
	 Expr.RenderXML(outp);
	 outp.Write( "</ExceptionHandler>" );
      }
   }
}
}
