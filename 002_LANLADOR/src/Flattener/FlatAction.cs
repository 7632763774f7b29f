/*
 * Base for every step stored in a flattened object's fragment list; FlatObject.AddAction sets
 * Unreachable, and subclasses override both text forms.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatAction: FlatBase
{
   public Boolean Unreachable;
   public FlatAction(Location w) : base(w) 
   { 
      Unreachable = false;
   }
   public override String ToString()
   {
      return "# FLATACTION"; 
   }
   public virtual void RenderXML(TextWriter outp)
   {
      outp.WriteLine( "<Flattened/>" );
   }
}
}
