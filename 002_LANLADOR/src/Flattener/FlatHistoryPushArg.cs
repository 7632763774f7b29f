/*
 * Operand carrying an Id string, printed as a # historyPush comment and written as the where
 * attribute of a HistoryPush element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatHistoryPushArg: FlatArg
{
   public String Id;
   public FlatHistoryPushArg(String n,Location w) : base(w) 
   {
      Id = n;
   }
   public override String ToString()
   {
      return "# historyPush: " + Id; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<HistoryPush where=\"" + Id + "\"/>" );
   }
}

}
