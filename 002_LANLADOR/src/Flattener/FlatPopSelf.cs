/*
 * Action with no operands that prints as self = parent and renders as an empty PopSelf element.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatPopSelf: FlatAction
{
   public FlatPopSelf(Location w) : base(w) 
   { }
   public override String ToString()
   {
      return "self = parent # & parent = null"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.WriteLine( "<PopSelf/>" );
   }
}
}
