using System.Collections;

using Utilities;
using CommandLine;

namespace Rewriter
{
    /// <summary>
    /// Implementing class for Rewriter -- described in detail arout each
    /// syntax rewriting.
    /// </summary>
    public class RewriterInfo
    {
	private Hashtable RewriterOptions;
        private string LocalName;

        /// <summary>
        /// Creates a rewriter with the given options.
        /// </summary>
        /// <param name="opts">Option string passed in from command line.</param>
        public RewriterInfo(string opts, Where.Location w)
        {
          RewriterOptions = CommandLineInfo.ParseOptions(opts);
          LocalName = "topLevel";
        }

	/// <summary>
	/// The entry point into all of the rewriter code.
	/// </summary>
	/// <param name="p">The program to rewrite.</param>
	/// <param name="opts">Option string passed in from command line.</param>
	/// <returns>The rewritten program.</returns>
	public static Syntax.SynExpr Parse(Syntax.SynExpr p, string opts) {
	  RewriterInfo r = new RewriterInfo(opts, p.Where);
	  return r.Rewrite(p);
	}


	/// <summary>
	/// The most general syntax rewriter dispatcher. Based on the syntactic
	/// type of the expression 't', this function picks which of the more
	/// specific syntax rewriters should be used on the expression.
	/// </summary>
	/// <param name="t"><see cref="SynExpr"/> that we are rewriting.</param>
	/// <returns>The rewritten syntax tree.</returns>
	private Syntax.SynExpr Rewrite(Syntax.SynExpr t) {
	  // See if it's a sequence of expressions first.
	  if(t is Syntax.SynDo) {
	    Syntax.SynDo d = (Syntax.SynDo)t;
	    for(int i = 0; i < d.Exprs.Length; i++)
	      d.Exprs[i] = Rewrite(d.Exprs[i]);
	  }

	  // A tuple becomes a frame with numbered fields.
	  else if(t is Syntax.SynTuple) {
	    Syntax.SynTuple s = (Syntax.SynTuple)t;
	    ArrayList TupleDefs = new ArrayList();
	    for(int i = 0; i < s.Exprs.Length; i++)
	      TupleDefs.Add(new Syntax.SynDef(Utility.TupleFieldName(i + 1),
	                                      s.Exprs[i], s.Exprs[i].Where));
	    return Rewrite(new Syntax.SynFrame(TupleDefs, null, null, s.Where));
	  }

	  // Next check for a catch.
	  else if(t is Syntax.SynCatch) {
	    Syntax.SynCatch s = (Syntax.SynCatch)t;
	    s.Expr = Rewrite(s.Expr);

	    // If there is a throw name, rewrite it into an explicit frame
	    // structure for definition.
	    if(s.ThrowName != null) {
	      ArrayList defs = new ArrayList();
	      defs.Add(new Syntax.SynDef(s.ThrowName,
	                                 new Syntax.SynThrow(t.Where),
	                                 t.Where));
	      s.Expr = new Syntax.SynFrame(defs, s.Expr, null, t.Where);
	      s.ThrowName = null;
	    }

	    // Make sure that the type of value will be an error.
	    if(!EndsInCCall(s.Expr)) {
	      if(RewriterOptions.ContainsKey('r'))
	        s.Expr = new Syntax.SynDo(Utility.MakeArrayList(new object[] {
	                   s.Expr,
	                   MakeCCall(new Syntax.SynThrow(s.Expr.Where),
	                             Rewrite(new Syntax.SynFrame(new ArrayList(),
	                                                         null, null,
	                                                         s.Expr.Where)))
	                 }), s.Expr.Where);
	      else
	        s.Expr = new Syntax.SynNotReturned(s.Expr, s.Expr.Where);
	    }
	  }

	  // Built in operations (like add, mult)
	  else if(t is Syntax.SynBuiltInCall) {
	    Syntax.SynBuiltInCall s = (Syntax.SynBuiltInCall)t;
	    s.Expr = Rewrite(s.Expr);
	  }

	  // A frame.
	  else if(t is Syntax.SynFrame) {
	    Syntax.SynFrame s = (Syntax.SynFrame)t;
	    // Gather local frame data.
	    ArrayList Defs = new ArrayList();
	    foreach(Syntax.SynDef d in s.FrameDefs) {
	      d.Expr = Rewrite(d.Expr);
	      Defs.Add(d);
	    }
	    s.FrameDefs = Defs;

	    if(s.Expr != null)
	      s.Expr = Rewrite(s.Expr);
	    else
	      s.Expr = new Syntax.SynSelf(s, t.Where);

	    if(s.AtEnd != null)
	      s.AtEnd = Rewrite(s.AtEnd);
	  }

	  // A call out to another code block.
	  else if(t is Syntax.SynCCall) {
	    Syntax.SynCCall s = (Syntax.SynCCall)t;
	    return MakeCCall(Rewrite(s.Expr1), Rewrite(s.Expr2), s.Expr3 != null ?
	                     Rewrite(s.Expr3) : null);
	  }
	  else if(t is Syntax.SynCCallWithEH) {
	    Syntax.SynCCallWithEH s = (Syntax.SynCCallWithEH)t;
	    s.Expr = Rewrite(s.Expr);
	    return s;
	  }
	  // The standard function call syntax.
	  else if(t is Syntax.SynFnCall) {
	    ArrayList CallFrameDefs = new ArrayList();
	    Syntax.SynFnCall s = (Syntax.SynFnCall)t;
	    Syntax.SynExpr Cont = new Syntax.SynThrow(s.Expr1.Where);
	    CallFrameDefs.Add(new Syntax.SynDef(Utility.SpecialArgsName,
	                                       s.Expr2, s.Expr2.Where));
	    Syntax.NameDefinition h = null;
	    if(RewriterOptions.ContainsKey('z')) {
	      h = new Syntax.NameDefinition(Utility.SpecialHistoryName,
	      			     	            s.Expr1.Where);
	      Cont = new Syntax.SynCont(s.Name, null,
	                                new Syntax.SynDo(Utility.MakeArrayList(new object[] {
	                                  new Syntax.SynHistoryPop
	                                  (new Syntax.SynName(h, s.Expr1.Where),
	                                   s.Expr1.Where),
	                                  MakeCCall(Cont,
	                                            new Syntax.SynContArg(s.Expr1.Where))
	                                 }), s.Expr1.Where), s.Expr1.Where);
	    }
	    CallFrameDefs.Add(new Syntax.SynDef(Utility.SpecialResultName, Cont,
	                                        s.Expr1.Where));
	    Syntax.SynExpr e = new Syntax.SynCatch(null,
	                                           MakeCCall
	                                             (s.Expr1,
	                                              new Syntax.SynFrame
	                                                (CallFrameDefs,
	                                                 null,
	                                                 null,
	                                                 s.Expr2.Where),
	                                              s.Expr3),
	                                           null,
	                                           s.Expr1.Where);
	    if(RewriterOptions.ContainsKey('z')) {
	      e = new Syntax.SynFrame(Utility.MakeArrayList(new object [] {
	          	        new Syntax.SynDef(h, new Syntax.SynHistoryPush(LocalName,
	                                                         s.Expr1.Where),
	                                          s.Expr1.Where)
	                      }),
	        e, null, s.Expr1.Where);
	    }
	    return Rewrite(e);
	  }
	  // A function definition.
	  else if(t is Syntax.SynFunction) {
	    Syntax.SynFunction s = (Syntax.SynFunction)t;
	    return MakeFunction(s.Name, s.ArgNames, s.HasArgNameList,
	                        false, s.Expr, t.Where);
	  }
	  // A continuation definition.
	  else if(t is Syntax.SynCont) {
	    Syntax.SynCont s = (Syntax.SynCont)t;
	    string[] argNames;

	    if(s.ArgName == null)
	      argNames = new string[0];
	    else
	      argNames = new string[] { s.ArgName };

	    return MakeFunction(s.Name, argNames, false, true, s.Expr, t.Where);
	  }
	  // Simple structures that require the translation of their arguments.
	  else if(t is Syntax.SynField) {
	    Syntax.SynField s = (Syntax.SynField)t;
	    s.Expr = Rewrite(s.Expr);
	  }
	  else if(t is Syntax.SynExceptionHandler) {
	    Syntax.SynExceptionHandler ss = (Syntax.SynExceptionHandler)t;
	    if(ss.Expr != null)
	      ss.Expr = Rewrite(ss.Expr);
	  }
	  else if(t is Syntax.SynNotReturned) {
	    Syntax.SynNotReturned s = (Syntax.SynNotReturned)t;
	    s.Expr = Rewrite(s.Expr);
	  }
	  else if(t is Syntax.SynAddToComplex) {
	    Syntax.SynAddToComplex s = (Syntax.SynAddToComplex)t;
	    s.Expr = Rewrite(s.Expr);
	  }

	  return t;
	}

	/// <summary>
	/// Determines whether an expression ends in a call out the a code
	/// block.
	/// </summary>
	/// <param name="t">The syntax tree to check.</param>
	/// <returns>True iff the expression ends in a call.</returns>
	private bool EndsInCCall(Syntax.SynExpr t) {
	  // Check a sequence of expressions
	  if(t is Syntax.SynDo) {
	    Syntax.SynDo s = (Syntax.SynDo)t;
	    return (s.Exprs.Length > 0 && EndsInCCall(s.Exprs[s.Exprs.Length - 1]));
	  }
	  // or a terminal of a frame.
	  else if(t is Syntax.SynFrame) {
	    Syntax.SynFrame s = (Syntax.SynFrame)t;
	    return (s.Expr != null && s.AtEnd == null && EndsInCCall(s.Expr));
	  }
	  return (t is Syntax.SynCCall || t is Syntax.SynCCallWithEH || t is Syntax.SynNotReturned);
	}

	//Makes a 2 argument C call
	private Syntax.SynExpr MakeCCall(Syntax.SynExpr e1, Syntax.SynExpr e2) {
		return MakeCCall(e1,e2,null);
	}

	//Makes a 3 argument C call
	private Syntax.SynExpr MakeCCall(Syntax.SynExpr e1, Syntax.SynExpr e2,
	 				Syntax.SynExpr e3) {
	  ArrayList Args = new ArrayList();
	  Args.Add(e1);
	  Args.Add(e2);
	  if(e3 != null)
	    Args.Add(e3);
	  else
	    Args.Add(new Syntax.SynExceptionHandler(
	                    new Syntax.SynName(Utility.TupleFieldName(1),
	                                       e1.Where),
	                    e1.Where));

	  return new Syntax.SynCCallWithEH(Rewrite(new Syntax.SynTuple(Args, e1.Where)),
	                                   e1.Where);
	}

	// Make a SynFunction into its simpler syntactic representation.
	private Syntax.SynExpr MakeFunction(string Name, string[] argNames,
	                   bool hasArgNameList, bool isCont, Syntax.SynExpr body,
	                   Where.Location w) {
	  Syntax.SynExpr ResultDef, throwDef, ret;
	  ArrayList OuterFrameDefs = new ArrayList(); // defs out of body
	  ArrayList FirstInnerFrameDefs = new ArrayList(); // first defs in body

	  // Rewrite the body with the function's name as the local name.
	  string OldLocalName = LocalName;
	  LocalName = Name;
	  ret = Rewrite(body);
	  LocalName = OldLocalName;

	  // Generate a new context for the body of the function. Names for the
	  // continuation should not come out of a function.
	  if(RewriterOptions.ContainsKey('c')) {
	    throwDef = new Syntax.SynName(Utility.SpecialCallName, w);
	    OuterFrameDefs.Add(new Syntax.SynDef(Utility.SpecialThrowName,
	                                    new Syntax.SynThrow(w), w));
	    OuterFrameDefs.Add(new Syntax.SynDef(Utility.SpecialCallName,
	                                         new Syntax.SynCatch(Name,
	                                         MakeCCall(new Syntax.SynName(Utility.SpecialThrowName, w),
	                                                   new Syntax.SynThrow(w)),
	                                         null, w), w));
	  }
	  else
	    throwDef = new Syntax.SynContArg(w);

	  // Treat normal and continuation returns differently.
	  if(isCont) {
	    ResultDef = throwDef;
	    if(!EndsInCCall(body))
	      ret = new Syntax.SynNotReturned(ret, w);
	  }
	  else {
	    ResultDef = new Syntax.SynField(throwDef, Utility.SpecialArgsName, w);
	    if(!EndsInCCall(body)) {
	      FirstInnerFrameDefs.Add(new Syntax.SynDef(Utility.SpecialResultName,
	                                      new Syntax.SynField(throwDef,
	                                                          Utility.SpecialResultName, w),
	                                      w));
	      ret = MakeCCall(new Syntax.SynName(Utility.SpecialResultName,w), ret);
	    }
	  }

	  // Provide definitions for argument names.
 	  if(hasArgNameList)
	    for(int i = 0; i < argNames.Length; i++)
	      FirstInnerFrameDefs.Add(new Syntax.SynDef(argNames[i],
	      			  		new Syntax.SynField(ResultDef,
	                                   	                    Utility.TupleFieldName(i + 1),
	                                                            w),
	                                                w));
	  else if(argNames.Length > 0)
	    FirstInnerFrameDefs.Add(new Syntax.SynDef(argNames[0], ResultDef, w));

	  // Package up the frame definitions as necessary.
	  if(FirstInnerFrameDefs.Count > 0)
 	    ret = new Syntax.SynFrame(FirstInnerFrameDefs, ret, null, w);
	  if(OuterFrameDefs.Count > 0)
	    ret = new Syntax.SynFrame(OuterFrameDefs, ret, null, w);
	  if(RewriterOptions.ContainsKey('c'))
	    return new Syntax.SynCatch(Name, ret, null, w);
	  return new Syntax.SynCont(Name, null, ret, w);
	}
    }
}
