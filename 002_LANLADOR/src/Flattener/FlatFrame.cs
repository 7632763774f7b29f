/*
 * Frame object labelled with prefix F that holds its field names and the names and frame numbers
 * it inherits from outer frames; actions added to it render as an AtEnd block after the fields.
 */
using System;
namespace Flattener 
{
using System.IO;
using Where;
using Utilities;
public class FlatFrame: FlatObject
{
   public FlatFieldArg[] FieldNames;
   public FlatFieldArg[] InheritedNames;
   public int[] InheritedFrames;
   /// <summary>
   /// Frames pass a null name, so OriginalName is always null here.
   /// </summary>
   public FlatFrame(FlatFieldArg[] names,FlatFieldArg[] outerNames,int[] outerFrames,Location w) : base("F",null,w)
   {
      FieldNames = names;
      InheritedNames = outerNames;
      InheritedFrames = outerFrames;
   }
   public override String ToString()
   {
      return "self = new " + HeadText();
   }
   public override void RenderXML(TextWriter outp)
   {
      outp.Write( "<Frame" );
      // The constructor always produces a label like F7, so the attribute is left out only if
      // Label is later set to simpleframe.
      if (Label != "simpleframe")
	 outp.Write( " label=\"" + Label + "\"" );
      outp.WriteLine( ">" );
      foreach( FlatFieldArg a in FieldNames )
      {
	 a.RenderXML( outp );
      }
      if (Frags.Count > 0)
      {   outp.WriteLine("<AtEnd>");
	  foreach( FlatAction a in Frags )
	  {
	     a.RenderXML( outp ); 
	  }
	  outp.WriteLine("</AtEnd>");
      }
      outp.WriteLine( "</Frame>" );
   }
   public override String HeadText()
   {
      String s = Label + "(";
      // Names are separated by spaces: fields a and b on F3 give F3(a b), and # has atEnd is
      // appended when actions exist.
      for(int i = 0; i<FieldNames.Length; i++)
      {
	 if (i>0)
	    s = s + " ";
	 s = s + Utility.QuoteName(FieldNames[i].Name);
      }
      s = s + ")";
      if (Frags.Count > 0)
	 s = s + " # has atEnd";
      return s;
   }

}
}
