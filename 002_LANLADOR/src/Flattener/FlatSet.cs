/*
 * Assignment action from Source to Target; the text form reads target = source, and the XML lists
 * Target before Source inside a Set element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatSet: FlatAction
{
   public FlatArg Target;
   public FlatArg Source;
   public FlatSet(FlatArg arg1,FlatArg arg2,Location w) : base(w) 
   {
      Target = arg1; 
      Source = arg2;
   }
   public override String ToString()
   {
      return Target.ToString() + " = " + Source.ToString();
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<Set>" );
      Target.RenderXML(outp);
      Source.RenderXML(outp);
      outp.WriteLine( "</Set>" );
   }
}




}
