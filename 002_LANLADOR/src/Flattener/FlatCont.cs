/*
 * Continuation object labelled with prefix C whose fragments render inside a Cont element;
 * RefToCont is a FlatContRefArg with the same label, so other actions can reference it.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
public class FlatCont: FlatObject
{
   public FlatContRefArg RefToCont;
   public FlatCont(String name,Location w) : base("C",name,w) 
   { 
      RefToCont = new FlatContRefArg(Label,w);
   }
   public override String ToString()
   {
      return Label + " = '{}:"; 
   }
   public override void RenderXML(TextWriter outp)
   {
      // The base constructor always creates Frags, so the self-closing form appears only if Frags
      // is later set to null.
      if (Frags != null)
      {
	 outp.WriteLine( "<Cont label=\"{0}\">", Label );
	 foreach( FlatAction a in Frags )
	 {
	    a.RenderXML( outp );
	 }
	 outp.WriteLine( "</Cont>", Label );      
      }
      else
      {
	 outp.WriteLine( "<Cont label=\"{0}\"/>", Label );
      }   
   }
   public override String HeadText()
   {
      // When control cannot reach the end, no result is printed.
      if (NotReached)
	 return "cont";
      else
	 return "cont # end reached: " + Result.ToString();
   }
}
}
