/*
 * Action and operand nodes for calls and complex values. FlatCCall, FlatCCallWithEH and
 * FlatNotReached are the actions after which FlatObject.AddAction treats later actions as
 * unreachable. FlatAddToComplex wraps one operand, and FlatComplexResultArg carries no data.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatCCall: FlatAction
{
   public FlatArg Continuation;
   public FlatArg Argument;
   public FlatArg ExceptionHandler;
   /// <summary>
   /// The arguments are stored as continuation, argument, exception handler, and RenderXML writes
   /// the child elements in that same order, so any reader of the XML depends on it.
   /// </summary>
   public FlatCCall(FlatArg arg1,FlatArg arg2,FlatArg arg3,Location w) : base(w) 
   { 
      Continuation = arg1;
      Argument = arg2;
      ExceptionHandler = arg3;
   }
   public override String ToString()
   {
      // For example, a continuation cont:C1 with argument nil and handler exceptionHandler prints
      // as cont:C1 '{nil, exceptionHandler}.
      return Continuation.ToString() + " '{" + 
      Argument.ToString() + ", " + ExceptionHandler.ToString() + "}"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.WriteLine( "<CCall>" );
      Continuation.RenderXML(outp);
      Argument.RenderXML(outp);
      ExceptionHandler.RenderXML(outp);
      outp.WriteLine( "</CCall>" );
   }
}
/// <summary>
/// Takes a single operand; like FlatCCall, it makes AddAction treat later actions as unreachable.
/// </summary>
public class FlatCCallWithEH: FlatAction
{
   public FlatArg Expr;
   public FlatCCallWithEH(FlatArg e,Location w) : base(w) 
   { 
      Expr = e;
   }
   public override String ToString()
   {
      return "ccallWithEH " + Expr.ToString(); 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.WriteLine( "<CCallWithEH>" );
      Expr.RenderXML(outp);
      outp.WriteLine( "</CCallWithEH>" );
   }
}

/// <summary>
/// Marker action that stops its object from keeping further actions unless the 'n' option is set.
/// </summary>
public class FlatNotReached: FlatAction
{
   public FlatNotReached(Location w) : base(w) 
   { }
   public override String ToString()
   {
      return "# not reached"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.WriteLine( "<NotReached/>" );
   }
}
public class FlatAddToComplex: FlatAction
{
   public FlatArg Expr;
   public FlatAddToComplex(FlatArg e,Location w) : base(w) 
   { 
      Expr = e;
   }
   public override String ToString()
   {
      return "'{" + Expr.ToString() + "} # add to complex"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.WriteLine( "<AddToComplex>" );
      Expr.RenderXML(outp);
      outp.WriteLine( "</AddToComplex>" );
   }
}
/// <summary>
/// Operand form of the complex value; its text uses the same '{ prefix that FlatAddToComplex
/// prints.
/// </summary>
public class FlatComplexResultArg: FlatArg
{
   public FlatComplexResultArg(Location w) : base(w) 
   { }
   public override String ToString()
   {
      return "'{} # complex result"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<ComplexResult/>" );
   }
}

}
