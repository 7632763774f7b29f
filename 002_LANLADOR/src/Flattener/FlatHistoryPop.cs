/*
 * Action holding one operand, printed as a # historyPop comment and rendered with that operand
 * nested inside a HistoryPop element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatHistoryPop: FlatAction
{
   public FlatArg Argument;
   public FlatHistoryPop(FlatArg a,Location w) : base(w) 
   { 
      Argument = a;
   }
   public override String ToString()
   {
      return "# historyPop: " + Argument.ToString(); 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<HistoryPop>" );
      Argument.RenderXML(outp);
      outp.WriteLine( "</HistoryPop>" );
   }
}
}
