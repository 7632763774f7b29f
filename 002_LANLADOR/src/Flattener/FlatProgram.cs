using System;
using System.IO;
using System.Collections;

using Utilities;
using CommandLine;

using Syntax;

namespace Flattener {
  ///
  ///Represents a flattened program.
  ///
  public class FlatProgram : FlatObject {
    ///
    ///Represent all the currently known flattened code objects.
    ///
    private ArrayList FlattenedObjects;

    ///
    ///Represents the flattened program objects, arranged to be emitted.
    ///
    public FlatObject[] ProgramObjects;

    ///
    ///A Continuation in which resulting code should be placed.
    ///
    public FlatObject CurrentTarget;

    /// <summary>
    /// Constructs a FlatProgram from a syntax tree.
    /// </summary>
    /// <param name="t">The syntax tree</param>
    /// <param name="opts">Option string passed in from command line.</param>
    public FlatProgram(SynExpr t, string opts) : base("T", "Main", t.Where) {
      FlatBase.FlattenerOptions = CommandLineInfo.ParseOptions(opts);
      FlattenedObjects = new ArrayList();
      ProgramObjects = null;

      // Special information
      FlatDoneArg DoneArg = new FlatDoneArg(t.Where);
      FlatExceptionHandlerArg UnhandledArg = new FlatExceptionHandlerArg(t.Where);

      // Set it up so that the main program frame invokes continuations after
      // the program completes, and the default exception handler has a value.
      AddObject(this);
      CurrentTarget = new FlatCont("CC" + Label, t.Where);
      AddObject(CurrentTarget);
      AddAction(MakeCCall(((FlatCont)CurrentTarget).RefToCont,
                          new FlatNilArg(t.Where), UnhandledArg,
                          t.Where));

      if(FlatBase.FlattenerOptions.ContainsKey('f'))
        Console.WriteLine("> " + ToString());

      // Convert rewritten but not flattened code into a flat form.
      FlattenExpr(t, 0);

      // Invoke final continuation and arrange to have the error handler go.
      CurrentTarget.AddAction(MakeCCall(DoneArg, CurrentTarget.Result, DoneArg,
                                        t.Where));
      // Fill in program objects to be scanned and written.
      PopulateProgramObjects();
    }

    ///
    ///Creates a FlatCCall.
    ///
    public FlatAction MakeCCall(FlatArg arg1, FlatArg arg2, FlatArg arg3,
                                Where.Location w) {
      return new FlatCCall(arg1, arg2, arg3, w);
    }

    /// <summary>
    /// Add a flattened object to this program.
    /// </summary>
    /// <param name="o">The flattened object to add.</param>
    public void AddObject(FlatObject o) {
      if(FlatBase.FlattenerOptions.ContainsKey('f'))
        Console.WriteLine("+ " + o.ToString());

      FlattenedObjects.Add(o);
    }

    ///
    ///Pretty print the program.
    ///
    public void PrettyPrint(TextWriter outp) {
      foreach(FlatObject s in ProgramObjects)
        s.PrettyPrint(outp);
    }

    /// <summary>
    /// Returns the program as a string.
    /// </summary>
    /// <returns>The given string.</returns>
    public override string HeadText() {
      return "program";
    }

    /// <summary>
    /// Flattens a name definition into the proper field access syntax. The
    /// depth passed should be the current depth of the FlatFrame when this
    /// access is performed (the actual frame accessed may be higher, but the
    /// depth should be reduced by the current number of enclosing frames).
    /// </summary>
    /// <param name="n">The reference to be flattened.</param>
    /// <param name="depth">The current frame depth.</param>
    /// <returns>The new FlatFieldArg.</returns>
    public FlatFieldArg
    FlattenNameInfo(NameDefinition n, int depth) {
      if(n.DefiningFrame!=null && depth<n.DefiningFrame.FrameLevel) {
          System.Console.WriteLine
            (">>>>> FlattenNameInfo, levels = {0} < {1}",
             depth, n.DefiningFrame.FrameLevel);
      }
      return new FlatFieldArg
        (new FlatParentArg
          (n.DefiningFrame == null ? 0 : depth - n.DefiningFrame.FrameLevel,
                                                               n.Where),
          n.Name, n.Where);
    }

    ///
    ///Fills in program objects, sorted into arrays by type for easier output.
    ///
    private void PopulateProgramObjects() {
      ProgramObjects = new FlatObject[FlattenedObjects.Count];

      // Look for tail recursive calls in the code objects, and mark them.
      foreach(FlatObject o in FlattenedObjects) {
        foreach(FlatAction a in o.Frags) {
          if(a is FlatPopSelf) {
            o.DoesPopSelf = true;
            break;
          }
        }
      }

      // Populate all program objects. This is more complicated to make the
      // output easier to work with.
      int objs = 0;
      foreach(FlatObject o in FlattenedObjects) {
        if(o is FlatProgram) {
          ProgramObjects[objs] = o;
          objs++;
        }
      }
      foreach(FlatObject o in FlattenedObjects) {
        if(o is FlatCont) {
          ProgramObjects[objs] = o;
          objs++;
        }
      }
      foreach(FlatObject o in FlattenedObjects) {
        if(o is FlatFrame) {
          ProgramObjects[objs] = o;
          objs++;
        }
      }
    }

    /// <summary>
    /// Convert the syntax tree to a flattened program using the standard
    /// dispatch method.
    /// </summary>
    /// <param name="t">The tree.</param>
    /// <param name="depth">The current depth of the frame.</param>
    public void FlattenExpr(SynExpr t, int depth) {
      // First dispatch on a sequence of expressions
      if(t is SynDo) {
        SynDo d = (SynDo)t;
        if(d.Exprs.Length > 0) {
          for(int i = 0; true; i++) {
            FlattenExpr(d.Exprs[i], depth);
            if(i >= d.Exprs.Length - 1)
              break;
            CurrentTarget.DiscardResult();
          }
        }
      }

      //Dispatch on a catch
      else if(t is SynCatch) {
        SynCatch s = (SynCatch)t;
        FlatCont c = new FlatCont((s.Name == null) ?
                                  s.ThrowName : s.Name,
                                  t.Where);
        AddObject(c);
        CurrentTarget.AddAction(new FlatSet(new FlatThrowArg(t.Where),
                                            c.RefToCont,
                                            t.Where));
        FlattenExpr(s.Expr, depth);
        CurrentTarget.AddAction(new FlatNotReached(t.Where));
        CurrentTarget = c;
        CurrentTarget.Result = new FlatContArg(t.Where);
        if(FlatBase.FlattenerOptions.ContainsKey('f'))
          Console.WriteLine("> " + CurrentTarget.ToString());
      }

      // Dispatch on a continuation
      else if(t is SynCont) {
        SynCont s = (SynCont)t;
        FlatCont c = new FlatCont(s.Name, t.Where);

        AddObject(c);

        FlatObject OldTarget = CurrentTarget;
        CurrentTarget = c;
        if(FlatBase.FlattenerOptions.ContainsKey('f'))
          Console.WriteLine("> " + CurrentTarget.ToString());
        FlattenExpr(s.Expr, depth);
        CurrentTarget.AddAction(new FlatNotReached(t.Where));
        CurrentTarget = OldTarget;
        CurrentTarget.Result = c.RefToCont;
        if(FlatBase.FlattenerOptions.ContainsKey('f'))
          Console.WriteLine("- " + CurrentTarget.ToString());
      }

      // Dispatch on a frame.
      else if(t is SynFrame) {
        SynFrame s = (SynFrame)t;
        FlatFieldArg[] FrameDefs = new FlatFieldArg[s.FrameDefs.Count];
        for(int i = 0; i < s.FrameDefs.Count; i++) {
          FrameDefs[i] = FlattenNameInfo(((SynDef)s.FrameDefs[i]).NameInfo,
                                        s.FrameLevel);
        }

        FlatFieldArg[] ArgumentDefs =
          new FlatFieldArg[s.UsedOuterDefs.Count];
        for(int i = 0; i < s.UsedOuterDefs.Count; i++) {
          ArgumentDefs[i] = FlattenNameInfo((NameDefinition)
                                            s.UsedOuterDefs[i],
                                            s.FrameLevel);
        }

        int[] Frames = new int[s.UsedOuterFrames.Count];
        for(int i = 0; i < s.UsedOuterFrames.Count; i++) {
          Frames[i] = s.FrameLevel - (int)s.UsedOuterFrames[i];
        }

        FlatFrame f = new FlatFrame(FrameDefs, ArgumentDefs, Frames, t.Where);
        AddObject(f);
        CurrentTarget.AddAction(f);

        foreach(SynDef d in s.FrameDefs) {
          FlattenExpr(d.Expr, s.FrameLevel);
          CurrentTarget.AddAction(
            new FlatSet(FlattenNameInfo(d.NameInfo, s.FrameLevel),
                        CurrentTarget.Result, d.Where));
        }
        FlattenExpr(s.Expr, s.FrameLevel);

        if(!CurrentTarget.NotReached) {
          if(CurrentTarget.Result.Contextual)
            CurrentTarget.AddAction(new FlatSet(new FlatFrameResultArg(t.Where),
                                                CurrentTarget.Result,
                                                t.Where),
                                    new FlatFrameResultArg(t.Where));
          CurrentTarget.AddAction(new FlatPopSelf(t.Where),
                                  CurrentTarget.Result);
        }

        if(s.AtEnd != null) {
          FlatObject OldTarget = CurrentTarget;
          CurrentTarget = f;
          if(FlatBase.FlattenerOptions.ContainsKey('f'))
            Console.WriteLine("> " + CurrentTarget.ToString());
          FlattenExpr(s.AtEnd, s.FrameLevel);
          f.DiscardResult();
          CurrentTarget = OldTarget;
          if(FlatBase.FlattenerOptions.ContainsKey('f'))
            Console.WriteLine("- " + CurrentTarget.ToString());
        }
      }

      // Most of the rest of the cases are simpler, from here.
      else if(t is SynName)
        CurrentTarget.Result = FlattenNameInfo(((SynName)t).NameInfo, depth);
      else if(t is SynBuiltInCall) {
        SynBuiltInCall s = (SynBuiltInCall)t;
        FlattenExpr(s.Expr, depth);
        CurrentTarget.AddAction(new FlatBuiltInCall(s.FnName,
                                                    CurrentTarget.Result,
                                                    s.Where));
        CurrentTarget.Result = new FlatBuiltInResultArg(s.Where);
      }

      else if(t is SynCCall) {
        SynCCall s = (SynCCall)t;

        FlattenExpr(s.Expr1, depth);
        FlatArg Fn = CurrentTarget.Result;
        FlattenExpr(s.Expr2, depth);
        FlatArg Args = CurrentTarget.Result;
        FlattenExpr(s.Expr3, depth);
        FlatArg ExceptionHandler = CurrentTarget.Result;
        CurrentTarget.AddAction(MakeCCall(Fn, Args, ExceptionHandler,
                                          s.Where));
      }

      // The normal way to call out to another codeblock.
      else if(t is SynCCallWithEH) {
        SynCCallWithEH s = (SynCCallWithEH)t;

        FlattenExpr(s.Expr, depth);
        CurrentTarget.AddAction(new FlatCCallWithEH(
                                  CurrentTarget.Result,
                                  s.Where));
      }

      // Special action taken after code block returns -- usually an error.
      else if(t is SynNotReturned) {
        FlattenExpr(((SynNotReturned)t).Expr, depth);
        CurrentTarget.AddAction(new FlatNotReached(t.Where));
      }

      // Allow access to the current frame.
      else if(t is SynSelf) {
        SynSelf s = (SynSelf)t;
        if(s.UsingFrame.FrameLevel < s.DefiningFrame.FrameLevel) {
          System.Console.WriteLine(">>>>> SynSelf, levels = {0} < {1}",
              s.UsingFrame.FrameLevel, s.DefiningFrame.FrameLevel);
        }

        CurrentTarget.Result = new FlatParentArg(s.UsingFrame.FrameLevel
                                                 - s.DefiningFrame.FrameLevel,
                                                 t.Where);
      }

      // Throwing an exception occurs by name.
      else if(t is SynThrow)
        CurrentTarget.Result = new FlatThrowArg(t.Where);

      // Allows an agument of a function to be the exception handler.
      else if(t is SynExceptionHandler) {
        SynExceptionHandler s = (SynExceptionHandler)t;
        if(s.Expr == null) {
          CurrentTarget.Result = new FlatExceptionHandlerArg(t.Where);
        }
        else {
          FlattenExpr(s.Expr, depth);
          CurrentTarget.Result = new FlatExceptionHandlerArg(CurrentTarget.Result,
                                                             s.Where);
        }
      }

      // Simple argument cases.
      else if(t is SynNil)
        CurrentTarget.Result = new FlatNilArg(t.Where);
      else if(t is SynField) {
        SynField s = (SynField)t;

        FlattenExpr(s.Expr, depth);
        CurrentTarget.Result = new FlatFieldArg(CurrentTarget.Result,
                                                s.Name, s.Where);
      }
      else if(t is SynNumber)
        CurrentTarget.Result = new FlatNumberArg(((SynNumber)t).IntegerValue,
                                                 t.Where);
      else if(t is SynString)
        CurrentTarget.Result = new FlatStringArg(((SynString)t).Text, t.Where);

      // Allows for reentry into a function, to ask for another answer, without
      // using coroutines.
      else if(t is SynAddToComplex) {
        FlattenExpr(((SynAddToComplex)t).Expr, depth);
        CurrentTarget.AddAction(new FlatAddToComplex(CurrentTarget.Result,
                                                     t.Where));
      }
      else if(t is SynComplexResult)
        CurrentTarget.Result = new FlatComplexResultArg(t.Where);

      // The continuation argument immediately to the right of a function.
      else if(t is SynContArg)
        CurrentTarget.Result = new FlatContArg(t.Where);

      // Histories allow for a simple implementation of a generator.
      else if(t is SynHistoryPop) {
        FlattenExpr(((SynHistoryPop)t).Expr, depth);
        CurrentTarget.AddAction(new FlatHistoryPop(CurrentTarget.Result,
                                                   t.Where),
                                new FlatVoidArg(t.Where));
      }
      else if(t is SynHistoryPush)
        CurrentTarget.Result = new FlatHistoryPushArg(((SynHistoryPush)t).Id,
                                                      t.Where);
      else
        global::Where.Location.Error("Unrecognized Syntactic Token in flattener: "
                             + t.GetType().ToString(), t.Where);
    }
  }
}
