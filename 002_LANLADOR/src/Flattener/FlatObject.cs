/*
 * Base for labelled containers of actions, such as continuations and frames. It records added
 * actions in order, tracks whether control can still reach the end, and registers the built-ins,
 * modules and assemblies those actions use in FlatBase's shared tables. Callers append through
 * AddAction, and the latest action's result stays in Result so DiscardResult can drop it.
 */
using System;
using System.Collections;
using System.IO;
using Utilities;
using Where;
using PatternMatching;
using NetPath;

namespace Flattener 
{
using Where;
public class FlatObject: FlatAction
{
   public String Label;
   public String OriginalName;
   /// <summary>
   /// One counter serves every subclass, so labels share a single sequence: a continuation created
   /// before a frame gets C1 and the frame gets F2.
   /// </summary>
   public static int LabelCount;
   public ArrayList Frags;
   public FlatArg Result;
   public Boolean NotReached;   
   public Boolean DoesPopSelf;
   public int MaxBuiltInArgCount;
   public FlatObject(String id,String name,Location w) : base(w) 
   { 
      Frags = new ArrayList();
      LabelCount++;
      Label = id + LabelCount.ToString();
      OriginalName = name;
      // A new object starts reachable with a void result, so DiscardResult does nothing before the
      // first action is added.
      Result = new FlatVoidArg( new Location() );
      NotReached = false;
      DoesPopSelf = false;
      MaxBuiltInArgCount = 0;
   }
   static FlatObject()
   {
      LabelCount = 0;
   }
   public void AddAction(FlatAction action,FlatArg result)
   {
      // With option 'f', each action is echoed to the console and marked X when it arrives after
      // control has left.
      if (FlattenerOptions.ContainsKey('f'))
	  System.Console.WriteLine( "* " + 
	    (!NotReached?" ":"X") + " " + action.ToString() );
      // After a jump, later actions are dropped and Result is unchanged, unless option 'n' keeps
      // them with the unreachable flag; a kept action that does not jump clears NotReached again.
      if (!NotReached || FlattenerOptions.ContainsKey('n') )
      {
	 action.Unreachable = NotReached;
	 Frags.Add( action );
	 Result = result;
	 NotReached = (action is FlatCCall || action is FlatCCallWithEH || action is FlatNotReached );
	 if (action is FlatBuiltInCall)
	 {
	    // check for prior listing
	    String s = ((FlatBuiltInCall) action).FnName;
	    NetPathInfo np = new NetPathInfo(s);
	    if (np.WrongnessInfo != null)
	    {
	       Location.Error( "Invalid external prototype: \"" + s + "\" (" +
		     np.WrongnessInfo + ")", action.Where );
	    }
	    else
	    {
	    int argCount = ((FlatBuiltInCall) action).ArgCount;
	    if (argCount > MaxBuiltInArgCount)
	       MaxBuiltInArgCount = argCount;
	    // Each distinct prototype gets the next BIF number, starting at BIF0; the type scan below
	    // runs only the first time a name is seen, while MaxBuiltInArgCount is updated for this
	    // object on every call.
	    if (!(FlatBase.UsedBuiltIns.ContainsKey(s)))
	    {
	       FlatBase.UsedBuiltIns[s] = "BIF" + FlatBase.UsedBuiltInCount.ToString();
	       FlatBase.UsedBuiltInCount ++;
	       if (np.ArgumentTypes != null)
	       {
		  ArrayList arraylist = new ArrayList( np.ArgumentTypes );
		  arraylist.Add( np.ResultType );
		  arraylist.Add( np.ClassType );
		  foreach( NetName a in arraylist )
		  {
		     if (a.ModuleName != null)
		       {
		          if (a.IsModule)
		          {
			    if (!(FlatBase.UsedModules.ContainsKey( a.ModuleName )))
			       FlatBase.UsedModules[a.ModuleName] = null;
		          }
		          else
		          if (!FlatBase.UsedAssemblies.ContainsKey(a.ModuleName) &&
		             a.ModuleName != "mscorlib")
		          {
		             // Assemblies other than mscorlib map to their AssemblyProperties entry, or to
		             // "{}" when there is none; modules are stored with a null value.
		             if (NetPathInfo.AssemblyProperties.ContainsKey(a.ModuleName))
			        FlatBase.UsedAssemblies[a.ModuleName] = NetPathInfo.AssemblyProperties[a.ModuleName];
		             else
			        FlatBase.UsedAssemblies[a.ModuleName] = "{}";
		          }
		       }
	          }
	       }
	    }
	    }
	 }
      }
   }
   public void AddAction(FlatAction action)
   {
      AddAction(action,new FlatVoidArg(action.Where));
   }
   public void DiscardResult()
   {
      if (!(Result is FlatVoidArg ))
	      AddAction( new FlatDiscard(Result,Result.Where) );
   }
   public override String ToString()
   {
      return Label + ": " + HeadText() + " # maxstack=" + MaxBuiltInArgCount.ToString();
   }
   public void PrettyPrint(TextWriter outp)
   {
      outp.WriteLine( Label + ": " + HeadText() );
      foreach( FlatAction a in Frags )
      {
	 outp.WriteLine( (!a.Unreachable?" ":"X") + " " + a.ToString() );
      }
   }
   public virtual String HeadText()
   {
      return "";
   }
}


}
