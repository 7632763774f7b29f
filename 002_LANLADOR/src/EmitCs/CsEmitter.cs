/*
 * Translates a list of flattened program fragments into C# source text and stores the result in
 * SourceText. The constructor writes a namespace header and sends each fragment to one of three
 * emitters: a top-level class with Main, a continuation class, or a frame class. All of them
 * append to the shared CurrentText writer. Trace labels (TraceFrame, TraceCont) are saved and
 * restored around nested emission, and ThisWhere/PreviousWhere suppress repeated location traces.
 * EmitFrags turns actions into statements, using ArgRepr to render arguments as expressions and
 * MakeBuiltInCall for external calls, with CoerceIn/CoerceOut inserting casts. Option letters in
 * the static CodeEmittingOptions table ('t', 'd', 'k', 'i') change what is printed or generated.
 */
using System;
using System.IO;
using System.Collections;

namespace EmitCs
{

// CsEmitter -- constructor emits the CS AST into .cs text
///////////////////////////////////////////////////////////

public class CsEmitter

{

/// <summary>
/// Filled only as the last step of the constructor, so it stays null until emission has completed.
/// </summary>
public  String SourceText;

/// <summary>
/// True when maxTr is zero or more; it decides whether trace helpers emit runtime Lanlador calls or
/// only plain comments.
/// </summary>
private Boolean EmitTracing;

/// <summary>
/// Holds " ~Label" while a frame class is being written and "" otherwise; WriteTrace uses it as the
/// first part of every trace text.
/// </summary>
private String TraceFrame;

/// <summary>
/// Continuation label used in trace text: "Main" inside the generated Main, or "
/// label[originalName]" inside a continuation class.
/// </summary>
private String TraceCont;

/// <summary>
/// Copied as a number into the generated Lanlador.ProcessCommandLine call, so the generated program
/// receives the same trace limit.
/// </summary>
private Int64 MaxTrace;

/// <summary>
/// Location of the fragment currently being dispatched; the emitters use it for TraceWhere calls
/// and for CCallWhere strings.
/// </summary>
private String ThisWhere;

/// <summary>
/// Last location written by WriteTraceWhere; EmitFrags compares against it so a run of actions at
/// one location traces it only once.
/// </summary>
private String PreviousWhere;

private TextWriter CurrentText;

/// <summary>
/// Static, so each constructor replaces the options for every instance; the nested ArgRepr reads it
/// through static code. Keys are single chars.
/// </summary>
private static Hashtable CodeEmittingOptions = new Hashtable ();

// C# operators of the "op_" builtins
private static Hashtable CsOperators = new Hashtable {
  {"Addition", "+"}, {"Subtraction", "-"}, {"Multiply", "*"}, {"Division", "/"},
  {"Modulus", "%"}, {"Equality", "=="}, {"Inequality", "!="}, {"LessThan", "<"},
  {"GreaterThan", ">"}, {"LessThanOrEqual", "<="}, {"GreaterThanOrEqual", ">="},
  {"BitwiseAnd", "&"}, {"BitwiseOr", "|"}, {"ExclusiveOr", "^"},
  {"LeftShift", "<<"}, {"RightShift", ">>"}};

/// <summary>
/// n names the generated namespace, fn is written as the first comment line, and fragments are
/// emitted in array order; a negative maxTr turns tracing off.
/// </summary>
public CsEmitter (String n,
                 String fn,
                 Flattener.FlatObject[] fragments,
                 String preamble,
                 String options,
                 Int32 maxTr) 
  
  {// emit cs program into StringWriter, and keep its content in SourceText
   
   // Parsed before anything is written, because every emitter and ArgRepr consult these options
   // while producing text.
   CodeEmittingOptions = CommandLine.CommandLineInfo.ParseOptions (options);
   
   if (CodeEmittingOptions.ContainsKey ('t'))
     {Console.WriteLine ("CS code generator: starting");
     };
   
   // A fresh StringWriter per instance; its content becomes SourceText at the end.
   CurrentText = new StringWriter ();
   CurrentText.WriteLine ("// {0}", fn);
   
   // Example: maxTr = -1 gives EmitTracing false, so WriteTrace writes "// ..." comments; maxTr =
   // 0 gives true and real Lanlador.TraceCode calls.
   EmitTracing = maxTr >= 0;
   TraceFrame = "";
   TraceCont = "";
   MaxTrace = maxTr;
   ThisWhere = "at the start";
   PreviousWhere = "at the start";
   
   // The preamble goes ahead of the namespace declaration, and only when it is not the empty
   // string.
   if (preamble != "") {CurrentText.WriteLine (""); CurrentText.WriteLine (preamble);};
   
   // The using directives are written inside the namespace block, right after its opening brace.
   CurrentText.WriteLine ("namespace " + n + " {");
   CurrentText.WriteLine ("");
   CurrentText.WriteLine ("using System;");
   CurrentText.WriteLine ("using System.Reflection;");
   CurrentText.WriteLine ("using LanladorRuntime;");
   CurrentText.WriteLine ("using CommandLine;");
   CurrentText.WriteLine ("");
   
   foreach (Flattener.FlatObject f in fragments)
      
      {ThisWhere = f.Where.ToString ();
      
       // Any fragment that is neither FlatProgram nor FlatCont goes to the final branch and is
       // cast to FlatFrame, which throws for any other type.
       if (f is Flattener.FlatProgram) 
         
         // a top-level program (method Main())
	 //////////////////////////////////////
         
         {EmitTopLevel ((Flattener.FlatProgram) f);
         }
       
       else if (f is Flattener.FlatCont)
         
         // a "continuation", generating a class +method
         ///////////////////////////////////////////////
         
         {Flattener.FlatCont fc = (Flattener.FlatCont) f;
          // DoesPopSelf decides whether EmitCont declares the _0childFrame local that FlatPopSelf
          // uses under option 'k'.
          EmitCont (fc.Label,
                    fc.OriginalName,
                    fc.Frags,
                    f.DoesPopSelf
                   );
         } // end of continuation handling
         
       else 
         
         // a frame constructor (generates class and constructor method)
	 ///////////////////////////////////////////////////////////////
         
         {Flattener.FlatFrame ff = (Flattener.FlatFrame) f;
          // ThisWhere already holds this fragment's location, so traces inside the frame's
          // finalizer refer to it.
          EmitFrame (ff);
         } // end of frame constructor handling
       
       // Blank line between generated classes.
       CurrentText.WriteLine ("");
      };
    
   // Closes the namespace opened at the start.
   CurrentText.WriteLine ("} // end of namespace " + n);
    
   // Takes the whole accumulated text at once; nothing is written after this point.
   SourceText = CurrentText.ToString ();
   
   if (CodeEmittingOptions.ContainsKey ('t'))
     {Console.WriteLine ("CS code generator: done");
     };
   
   } // end of CS code emission



/// <summary>
/// Writes a class holding a static BaseState and Main. Main processes the command line, builds the
/// first LanladorState, points NextCont at the continuation class "C"+Label, and runs
/// Lanlador.CallContinuations. Any exception goes to Lanlador.Crash, and Main returns
/// Lanlador.ExitCode. The "C"+Label class is emitted afterwards.
/// </summary>
private void EmitTopLevel (Flattener.FlatProgram f)
  
  {// emit a "top level"
   // n.b. "{{" escapes "{" for ".NET" string formatting
   
   if (CodeEmittingOptions.ContainsKey ('t'))
     {Console.WriteLine ("CS code generator: top level \"{0}\"", f.Label);
     };
   
   CurrentText.WriteLine ("class " + f.Label + " {");
   CurrentText.WriteLine ("  private static LanladorState BaseState;");
   
   CurrentText.WriteLine ("public static int Main (String [] args) {");
   
   // Traces inside Main are labelled "Main"; the old label is restored after the class is closed.
   String saveTraceCont = TraceCont;
   TraceCont = "Main";
   
   // The {0} placeholder is a format item filled with MaxTrace, not C# text.
   CurrentText.WriteLine ("  Lanlador.ProcessCommandLine (args, {0});", MaxTrace);
   CurrentText.WriteLine ("try {");
   // Records this fragment's location so later emitters skip an identical TraceWhere.
   WriteTraceWhere (ThisWhere);
   PreviousWhere = ThisWhere;
   
   WriteTrace ("start");
   
   // currentState is declared inside the try block, so the catch reaches it only through the
   // static BaseState assigned two lines below.
   CurrentText.WriteLine ("  LanladorState currentState = new LanladorState ();");
   CurrentText.WriteLine ("  currentState.IsTopLevel = true;");
   CurrentText.WriteLine ("  BaseState = currentState;");
   // The "C"+Label name matches the continuation class emitted by the EmitCont call at the end of
   // this method.
   CurrentText.WriteLine ("  currentState.NextCont = new C{0} (currentState);", f.Label);
   CurrentText.WriteLine ("  currentState.ContArg = Lanlador.NilValue;");
   // The location is escaped so quotes or backslashes in it stay inside the generated string
   // literal.
   CurrentText.WriteLine ("  currentState.CCallWhere = \"{0}\";", Utilities.Utility.CsEscape (ThisWhere.ToString ()));
   CurrentText.WriteLine ("  Lanlador.CallContinuations (currentState);");
   CurrentText.WriteLine ("} catch (Exception e) {");
   CurrentText.WriteLine ("  Lanlador.Crash (BaseState, e);");
   CurrentText.WriteLine ("}");
   CurrentText.WriteLine ("  return Lanlador.ExitCode;");
   CurrentText.WriteLine ("} // end of Main");
   CurrentText.WriteLine ("} // end of class " + f.Label);
   TraceCont = saveTraceCont;
   CurrentText.WriteLine ("");

   // Emitted after Main's class is closed, so it is a sibling class in the namespace; false means
   // no _0childFrame local is declared.
   EmitCont ("C" + f.Label,
             f.OriginalName,
             f.Frags,
             false
            );
   } // end of EmitTopLevel
   

/// <summary>
/// Writes a LanladorCont subclass with a state constructor, a parameterless constructor, and an
/// override of _0CCall. _0CCall copies the continuation's _0Frame and _0Throw into
/// currentState.Self and Throw, then runs the body from EmitFrags in tail-call mode. An empty frags
/// list produces a "no body!" comment instead.
/// </summary>
private void EmitCont (String label, String originalName, ArrayList frags, bool doesPopSelf )
  
  {if (CodeEmittingOptions.ContainsKey ('t'))
     {Console.WriteLine ("// CS code generator: cont \"{0}\"", label);
     };
   // The brace is passed as argument {1} because a literal "{" inside a format string would be
   // read as a format item.
   CurrentText.WriteLine ("class {0} : LanladorCont {1}", label, "{");
   if (originalName != null) {CurrentText.WriteLine ("  // {0}", originalName);};
   // Both constructors have empty bodies and only forward to the base constructors.
   CurrentText.WriteLine ("public {0} (LanladorState s) : base (s) {1}{2}", label, "{", "}");
   CurrentText.WriteLine ("public {0} () : base () {1}{2}", label, "{", "}");
   
   CurrentText.WriteLine ("public override void _0CCall (LanladorState currentState) {");
   // The local is declared only when option 'k' is set and this continuation pops Self; EmitFrags
   // relies on the same two conditions.
   if (CodeEmittingOptions.ContainsKey ('k'))
     {if (doesPopSelf)
        {CurrentText.WriteLine ("  LanladorFrame _0childFrame;");
        };
     }; 
   // Self and Throw are reloaded from the continuation object on every entry, so the body runs
   // against the frame captured when it was created.
   CurrentText.WriteLine ("  currentState.Self = _0Frame;");
   CurrentText.WriteLine ("  currentState.Throw = _0Throw;");
   
   String saveTraceCont = TraceCont;
   // Example: label "C12" with originalName "f" gives TraceCont " C12[f]".
   TraceCont = " " + label;
   if (originalName != null) {TraceCont = TraceCont + 
                                          "[" + 
                                          Utilities.Utility.CsEscape (originalName) + 
                                          "]";
                             };
   
   // Also traces ContArg, Self, Throw and ExceptionHandler on entry when tracing is on.
   WriteTraceWhere (ThisWhere);
   PreviousWhere = ThisWhere;
   WriteTrace ("start cont");
   WriteTraceArg ("currentState.ContArg");
   WriteTraceArg ("currentState.Self");
   WriteTraceArg ("currentState.Throw");
   WriteTraceArg ("currentState.ExceptionHandler");
   
   // UseTailCall true makes every ccall end with "return;", so _0CCall exits after setting
   // NextCont instead of calling further continuations itself.
   if (frags.Count > 0)
     {EmitFrags (frags, true, doesPopSelf);
     }
   else
     {CurrentText.WriteLine ("  // no body!");
     };
     
   // This is a plain WriteLine(string), not a format call, so "}}" writes two braces: one closes
   // _0CCall and one closes the class.
   CurrentText.WriteLine ("}} // end of class " + label);
   TraceCont = saveTraceCont;
   } // end of EmitCont
   

/// <summary>
/// Writes a LanladorFrame subclass with one public object field per frame variable and a
/// constructor that calls the base with the state and an escaped location. The constructor sets
/// every field to Lanlador.NilValue; under 'k' it also adds inherited-frame link fields. A frame
/// with fragments also gets a finalizer and a "C"+Label continuation class.
/// </summary>
private void EmitFrame (Flattener.FlatFrame f)
  
  {if (CodeEmittingOptions.ContainsKey ('t'))
     {Console.WriteLine ("CS code generator: frame \"{0}\"", f.Label);
     };
   String saveTraceFrame = TraceFrame;
   TraceFrame = " ~" + f.Label;
  
   // Names pass through CsNameize and are later written with an "@" prefix, so a name that is a C#
   // keyword is still a valid identifier.
   ArrayList localNames = new ArrayList();
   int i;
   for (i = 0; i < f.FieldNames.Length; i++)
       {localNames.Add(Utilities.Utility.CsNameize(f.FieldNames[i].Name));
       };
   
   // make class for frame
    
   CurrentText.WriteLine("class " + f.Label + " : LanladorFrame {");
   // add fields
   
   foreach (String fl in localNames)
      {CurrentText.WriteLine ("  public object @" + fl + ";");
      };
      
   // Under 'k', each inherited frame number n adds a field "_0_Fn" that holds a direct link to an
   // ancestor frame.
   if (CodeEmittingOptions.ContainsKey('k'))
     {foreach (Int32 fnum in f.InheritedFrames)
	 {CurrentText.WriteLine ("  public object @_0_F{0};", fnum);
	 };
     };
   // add constructor (any following indentations are lost)
   CurrentText.WriteLine ("public " + f.Label + "(LanladorState @_0state) : " +
                         "base (@_0state, " +
                         "\"" + 
                         Utilities.Utility.CsEscape (f.Where.ToString ()) + 
                         "\"" + 
                         ") {");
   
   // initialize fields to empty values
   
   foreach (String fl in localNames)
      {CurrentText.WriteLine ("  @" + fl + " = Lanlador.NilValue;");
      };
      
   // Link 1 (or lower) is the constructor's _0Frame. Higher links are read from the parent's link
   // one level lower. Example: fnum 3 becomes Lanlador.GetFieldValue (_0Frame, "_0_F2").
   if (CodeEmittingOptions.ContainsKey('k'))
     {foreach (Int32 fnum in f.InheritedFrames)
	 {CurrentText.WriteLine ("  @_0_F{0} = {1};", fnum,
                                 (fnum <= 1) 
                                  ? ("_0Frame"):("Lanlador.GetFieldValue (_0Frame, \"_0_F" + 
                                                                     ((Int32) (fnum - 1)).ToString () +
                                                                     "\")"));
	 };
     };
      
   // Closes the constructor.
   CurrentText.WriteLine ("}");
   
   // if this class has any methods, generate a dummy destructor
   // so we can intercept any entry to those methods, by
   // way of resurrection
      
   if (f.Frags.Count > 0)
     {// If class has any methods, create a Finalizer
      // By convention, Finalizer has, as its first statment,
      // a test for "Lanlador.DontFinalize"
      // In addition to possibly preserving the frame from finalization,
      // this Finalizer executes the starting continuation
      
      CurrentText.WriteLine ("~" + f.Label + " () {");
      
      // Test if we want Finalization, or just resurrection
      
      CurrentText.WriteLine ("  if (Lanlador.DontFinalize) return;");
      
      // The finalizer builds its own state, with this frame as Self and the default exception
      // handler, then runs the frame's starting continuation.
      CurrentText.WriteLine ("  LanladorState currentState = new LanladorState ();");
      CurrentText.WriteLine ("  currentState.Self = this;");
      CurrentText.WriteLine ("  currentState.Throw = _0Throw;");
      CurrentText.WriteLine ("  currentState.ExceptionHandler = Lanlador.DefaultExceptionHandlerValue;");
      // Traces use TraceFrame, which is still " ~Label" here.
      WriteTraceWhere (ThisWhere);
      PreviousWhere = ThisWhere;
      
      WriteTrace ("start atEnd " + f.Label);
      WriteTraceArg ("currentState.Self");
      WriteTraceArg ("currentState.Throw");

      // Starts the same "C"+Label class that is emitted after this frame class.
      CurrentText.WriteLine ("  currentState.NextCont = new C{0} (currentState);", f.Label);
      CurrentText.WriteLine ("  currentState.ContArg = Lanlador.NilValue;");
      CurrentText.WriteLine ("  currentState.CCallWhere = \"{0}\";", Utilities.Utility.CsEscape (ThisWhere.ToString ()));
      CurrentText.WriteLine ("  Lanlador.CallContinuations (currentState);");
      WriteTrace ("end atEnd " + f.Label);
      CurrentText.WriteLine ("} // end of ~" + f.Label);
     };
  
   // Closes the frame class. The continuation class must be emitted outside it, as a separate
   // class.
   CurrentText.WriteLine ("} // end of class " + f.Label);
   // Restored before the continuation is emitted, so the continuation's traces carry no frame
   // prefix.
   TraceFrame = saveTraceFrame;
      
   // define added continuations
   
   if (f.Frags.Count > 0)
     {EmitCont ("C" + f.Label,
                f.OriginalName,
                f.Frags,
                false
               );
     }
   } // end of EmitFrame


/// <summary>
/// Writes "frame cont: code", either as a Lanlador.TraceCode call or as a comment. Only code is
/// escaped. Example: TraceFrame " ~F3", TraceCont " C4" and code "start cont" give the text " ~F3
/// C4: start cont".
/// </summary>
private void WriteTrace (String code)
   
   {if (EmitTracing==true)
      {CurrentText.WriteLine ("  Lanlador.TraceCode (\"{0}{1}: {2}\");",
                             TraceFrame,
                             TraceCont,
                             Utilities.Utility.CsEscape (code)
                            );
      }
    else
      {CurrentText.WriteLine ("  // {0}{1}: {2}",
                             TraceFrame,
                             TraceCont,
                             Utilities.Utility.CsEscape (code)
                            );
      };
   } // end of WriteTrace


/// <summary>
/// Emits nothing when tracing is off. arg is used twice: escaped as the label and raw as the
/// expression whose value is traced.
/// </summary>
private void WriteTraceArg (String arg)
   
   {if (EmitTracing==true)
      {CurrentText.WriteLine ("  Lanlador.TraceArg (\"{0}\", {1});",
                             Utilities.Utility.CsEscape (arg),
                             arg
                            );
      };
   } // end of WriteTraceArg


/// <summary>
/// Same as WriteTraceArg but with an empty label; arg is inserted unescaped as the traced
/// expression.
/// </summary>
private void WriteTraceValue (String arg)
   
   {if (EmitTracing==true)
      {CurrentText.WriteLine ("  Lanlador.TraceArg (\"\", {0});", arg);
      };
   } // end of WriteTraceArg


/// <summary>
/// Emits a runtime location marker only when tracing is on; callers update PreviousWhere
/// themselves.
/// </summary>
private void WriteTraceWhere (String w)
   
   {if (EmitTracing==true)
      {CurrentText.WriteLine ("  Lanlador.TraceWhere (\"{0}\");", Utilities.Utility.CsEscape (w));
      };
   } // end of WriteTraceWhere



/// <summary>
/// Casts only when the argument's type differs from the target type and the target is not "object".
/// Example: a number argument of type "Int64" requested as "LanladorCont" becomes "((LanladorCont)
/// ((Int64) (5)))".
/// </summary>
private static String EmitArg (String targetType, Flattener.FlatArg a)

   {ArgRepr ar = new ArgRepr (a);
    if (ar.ArgType==targetType || targetType=="object") 
       {return ar.RhsValue;}
    else
       {return "((" + targetType + ") " + ar.RhsValue + ")";}
   } // can-overloading


/// <summary>
/// Returns the value expression with no cast; it is static so ArgRepr can call it.
/// </summary>
private static String EmitArg (Flattener.FlatArg a)

   {ArgRepr ar = new ArgRepr (a);
    return ar.RhsValue;
   } // can-overloading

/// <summary>
/// For each action, traces its location (only when it changed) and its text, then writes the
/// statements for its type. UseTailCall decides whether continuation calls return or run the
/// continuations inline. doesPopSelf must match the flag EmitCont used when declaring _0childFrame.
/// </summary>
private void EmitFrags (ArrayList frags, 
                       bool UseTailCall, 
                       bool doesPopSelf)
  
  {PreviousWhere = "";
  
   // Every element is cast to FlatAction; an element of another type throws here.
   foreach (Flattener.FlatAction a in frags)
   
      {String where = a.Where.ToString ();
      
       // FlatCont entries are skipped for location and text tracing.
       if (!(a is Flattener.FlatCont))
         {if (where!=PreviousWhere)
           {WriteTraceWhere (where);
            PreviousWhere = where;
           };
        
          WriteTrace (a.ToString());
         };
       
       // Three forms of assignment. With no lvalue, a message is printed and no code is written.
       // With a suffix, an accessor call wraps the value, e.g. SetFieldValue (f, "x", v).
       // Otherwise a plain assignment is written, commented out when both sides have the same
       // text.
       if (a is Flattener.FlatSet)
         {Flattener.FlatSet fs = (Flattener.FlatSet) a;
          ArgRepr lhs = new ArgRepr (fs.Target);
          // The source is cast to the target's type; field targets have type "object", so their
          // sources are not cast.
          String rhs = EmitArg (lhs.ArgType, fs.Source);
          if (lhs.LhsValue==null)
            {Console.WriteLine ("Invalid LHS value {0} {1}", lhs.RhsValue, where);
            }
          else if (lhs.LhsSuffix!=null)
            {CurrentText.WriteLine ("  {0}{1}{2};",
                                   lhs.LhsValue,
                                   rhs,
                                   lhs.LhsSuffix
                                  );
             }
           else
            {CurrentText.WriteLine ("  {0}{1} = {2};",
                                    (lhs.LhsValue==rhs) ? "// ":"",
                                    lhs.LhsValue,
                                    rhs
                                   );
            };
          // Traces the target's value after the assignment.
          WriteTraceValue (lhs.RhsValue);
         }
       
       else if (a is Flattener.FlatPopSelf)
          {if (!CodeEmittingOptions.ContainsKey('k'))
	     {CurrentText.WriteLine ("  currentState.Self = currentState.Self._0Frame;");
	     }
	   else if (doesPopSelf)
	     {// Debugging version -- keep Self on stack!
	      CurrentText.WriteLine ("  _0childFrame = currentState.Self;");
	      CurrentText.WriteLine ("  currentState.Self = _0childFrame._0Frame;");
	      // Done after Self has moved, so the parent is still reachable when the link is cleared.
	      CurrentText.WriteLine ("  _0childFrame._0Frame = null;");
             }
	   else
	     {// Original way.  Uses local _0childFrame variable
	      Console.WriteLine ("<<unexpected used of _0childFrame>>");
	      CurrentText.WriteLine ("  { // unexpected used of _0childFrame");
	      // The braces make this _0childFrame local to the block, so it cannot clash with another
	      // declaration in the method.
	      CurrentText.WriteLine ("    LanladorFrame _0childFrame = currentState.Self;");
	      CurrentText.WriteLine ("    currentState.Self = _0childFrame._0Frame;");
	      CurrentText.WriteLine ("    _0childFrame._0Frame = null;");
	      CurrentText.WriteLine ("  }");
	     };
	  // Traces the new Self when tracing is on.
	  WriteTraceValue ("currentState.Self");
          }       
       else if (a is Flattener.FlatDiscard)
          {Flattener.FlatDiscard fc = (Flattener.FlatDiscard) a;
	   // Only a comment is written, so the argument expression is never evaluated.
	   CurrentText.WriteLine ("  // discard " + EmitArg (fc.Argument) + ";");
          }
       
       else if (a is Flattener.FlatFrame)
          {CurrentText.WriteLine ("  currentState.Self = new {0} (currentState);", ((Flattener.FlatFrame) a).Label);
          }
       
       else if (a is Flattener.FlatCCall)
          {Flattener.FlatCCall fc = (Flattener.FlatCCall) a;
           // The three expressions are built as text here; their order in the generated code is
           // decided below.
           String c = EmitArg (fc.Continuation);
           String v = EmitArg (fc.Argument);
           String eh = EmitArg ("LanladorCont", fc.ExceptionHandler);
	   // NextCont is always assigned. ContArg and ExceptionHandler assignments that would copy a
	   // slot onto itself are written only as comments.
	   CurrentText.WriteLine ("  currentState.NextCont = {0};", c);
	  // If possible, omit false alarm assignment
	  if (eh=="currentState.ExceptionHandler")
	     {if (v=="currentState.ContArg")
	        {CurrentText.WriteLine ("  // {0} = {0};", v);
	        }
	      else
	        {CurrentText.WriteLine ("  currentState.ContArg = {0};", v);
                };
              // Handler unchanged: only the argument may need storing.
              CurrentText.WriteLine ("  // {0} = {0};", eh);
	     }
           else if (v=="currentState.ContArg")
             {CurrentText.WriteLine ("  // {0} = {0};", v);
              // Argument unchanged: only the handler is stored.
              CurrentText.WriteLine ("  currentState.ExceptionHandler = {0};", eh);
             } 
	  else
	     {CurrentText.WriteLine ("  { LanladorCont E = " + eh + ";");
	      CurrentText.WriteLine ("    currentState.ContArg = {0};", v);
              CurrentText.WriteLine ("    currentState.ExceptionHandler = E;");
	      CurrentText.WriteLine ("  }");
             };
	   // Records where the call happened, for the runtime to report.
	   CurrentText.WriteLine ("  currentState.CCallWhere = \"" + 
                                   Utilities.Utility.CsEscape (a.Where.ToString ()) + 
                                   "\";");
	   // Example: in EmitCont this is true, so the body ends with "return;" and its remaining text
	   // after the call is unreachable.
	   if (UseTailCall)
	      {WriteTrace ("tail. ccall");
	       CurrentText.WriteLine ("  return;");
	      }
           else
	      {WriteTrace ("non-tail. ccall");
               // Runs the continuations directly when not in tail-call mode.
               CurrentText.WriteLine ("  Lanlador.CallContinuations (currentState);");
	      };
          }     
       else if (a is Flattener.FlatCCallWithEH)
          {String c = EmitArg (((Flattener.FlatCCallWithEH) a).Expr);
           CurrentText.WriteLine ("  currentState.NextCont = (LanladorCont) Lanlador.GetFieldValue (" + c + ", \"_01\");");
	   CurrentText.WriteLine ("  currentState.ContArg = Lanlador.GetFieldValue (" + c + ", \"_02\");");
	   CurrentText.WriteLine ("  currentState.ExceptionHandler = (LanladorCont) Lanlador.GetFieldValue (" + c + ", \"_03\");");
	   CurrentText.WriteLine ("  currentState.CCallWhere = \"" + 
                                   Utilities.Utility.CsEscape (a.Where.ToString ()) + 
                                   "\";");
           if (UseTailCall)
	      {WriteTrace ("tail. ccall");
	       CurrentText.WriteLine ("  return;");
	      }
           else
	      {WriteTrace ("non-tail. ccall");
               CurrentText.WriteLine ("  Lanlador.CallContinuations (currentState);");
	      };
           }
       else if (a is Flattener.FlatAddToComplex)
          {Flattener.FlatAddToComplex fc = (Flattener.FlatAddToComplex) a;
	   // Adds the argument's value to the current frame's result through its _0AddToResult member.
	   CurrentText.WriteLine ("  currentState.Self._0AddToResult (" + 
				   EmitArg (fc.Expr) + 
				   ");");
          } 
       
       else if (a is Flattener.FlatBuiltInCall) 
          {Flattener.FlatBuiltInCall fc = (Flattener.FlatBuiltInCall) a;
           // The call's value ends up in currentState.BuiltInResult, which is traced next.
           MakeBuiltInCall (fc.FnName, fc.Argument);
           WriteTraceArg ("currentState.BuiltInResult");
          }
       
       else if (a is Flattener.FlatNotReached)
	  {CurrentText.WriteLine ("  Lanlador.NotReached (\"" + 
				   Utilities.Utility.CsEscape (a.Where.ToString ()) +
				   "\");");
          }
       
       else if (a is Flattener.FlatHistoryPop)
	  {CurrentText.WriteLine ("  currentState.PopHistory (" + 
				   EmitArg (((Flattener.FlatHistoryPop) a).Argument) +
				   ");");
          }
       
       else 
         {Where.Location.Error ("Unrecognized action type in C# code: " + a.ToString (),
                                a.Where
                               );
          // After reporting the error, the action text is kept as a comment so emission can
          // continue.
          CurrentText.WriteLine ("  // " + a.ToString ());
         };
       };
   } // end of cs-emit-frags


/// <summary>
/// Maps an external result type to the runtime type. "string" becomes String. "int32", "int64" and
/// "int" are widened to Int64, e.g. "f ()" becomes "((Int64) f ())". Any other type is left
/// unchanged.
/// </summary>
private ArgRepr CoerceIn (String sourceType, String arg)

  {if (sourceType=="string")
     {return (new ArgRepr ("String", arg));} 
   else if (sourceType=="int32" || 
            sourceType=="int64" ||
            sourceType=="int"
        )
     {return (new ArgRepr ("Int64", "((Int64) " + arg + ")"));}
   else
     {return (new ArgRepr (sourceType, arg));};
   } // can-overloading


/// <summary>
/// Same as the four-argument form with checking enabled.
/// </summary>
private String CoerceOut (String targetType, String arg, String w)

   {return CoerceOut (targetType, true, arg, w);} // can-overloading

/// <summary>
/// Casts a stored object to an external parameter type. Under 'd', string, int64 and int32 go
/// through Lanlador.CheckedValueType with the location w. With canbechecked false, or without 'd',
/// they are cast directly. Any other type falls through to its erased name.
/// </summary>
private String CoerceOut (String targetType, 
                         bool    canbechecked, 
                         String  arg, 
                         String w)
   
   {// n.b. canbechecked allows us to disable casting on special cases
    
    // convert runtime paths to source paths
    
    String erasedTargetType = targetType;
    PatternMatching.MatchingInput nptemp = new PatternMatching.MatchingInput (targetType);
    // The pattern allows an optional "class " prefix, an optional bracketed section and an
    // optional "Lanlador." qualifier, and saves the rest as rootname. When it fails, the full type
    // name is used.
    if (nptemp ^ (PatternMatching.Pattern.Is ("class ")[0,1]) &
                 (PatternMatching.Pattern.Is ("[") &
                   PatternMatching.Pattern.NoneOf ("]")[0] &
                   PatternMatching.Pattern.Is ("]"))[0,1] &
                 (PatternMatching.Pattern.Is ("Lanlador."))[0,1] &
                 PatternMatching.Pattern.NoneOf ("")[0] . Save ("rootname"))                 
       {erasedTargetType = nptemp["rootname"];
       };

    // Integers are stored as boxed Int64, and unboxing a boxed Int64 straight to Int32 throws, so
    // the non-checked int32 case casts through Int64 first.
    if (CodeEmittingOptions.ContainsKey ('d') && canbechecked!=false)
       {if (targetType=="string")
          {return ("((String) Lanlador.CheckedValueType (\"string\", " + arg + ", \"" + w + "\"))");}
       else if (targetType=="int64")
          {return ("((Int64) Lanlador.CheckedValueType (\"int64\", " + arg + ", \"" + w + "\"))");}
       else if (targetType=="int32")
          {return ("((Int32) Lanlador.CheckedValueType (\"int32\", " + arg + ", \"" + w + "\"))");}
       }
    else
       {if (targetType=="string")
          {return ("((String) " + arg + ")");}
        else if (targetType=="int64")
          {return ("((Int64) " + arg + ")");}
        else if (targetType=="int32")
	  {return ("((Int32) (Int64) " + arg + ")");};
       };
    
    // Example: erased "Int32" gives "((Int32) (Int64) arg)"; any type starting with "Int" takes
    // this route.
    if (erasedTargetType=="object")
      {return arg;}
    
    else if (erasedTargetType ^ PatternMatching.Pattern.Is ("Int"))
      {return ("((" + erasedTargetType + ") (Int64) " + arg + ")");}
    
    else 
      {return "((" + erasedTargetType + ") " + arg + ")";};
    } // end of CoerceOut

/// <summary>
/// Three forms, in order of precedence: 'd' gives a checked get with location, 'i' gives
/// reflection, and the default is Lanlador.GetFieldValue. The field name is passed through
/// CsNameize first.
/// </summary>
private String GetRuntimeField (String frame, String name, Where.Location w)

   {String fn = Utilities.Utility.CsNameize (name);
   
    if (CodeEmittingOptions.ContainsKey('d'))
      {return ("Lanlador.CheckedLocalGet (" + 
               frame + ", " + 
               "\"" + fn + "\", " +
               "\"" + Utilities.Utility.CsEscape (w.ToString()) + "\"" +
                ")");
      }

    // faster methods, with decreasing frequency of use and 
    //  dependability

    else if (CodeEmittingOptions.ContainsKey('i'))
      {// direct field access, using .NET
       // The frame text appears twice in the reflection form, so that expression is evaluated
       // twice.
       return (frame + ".GetType ().GetField (\"" + fn + "\").GetValue (" + frame + ")");}
    
    else 
      {return ("Lanlador.GetFieldValue (" + frame + ", \"" + fn + "\")");};
    } // end of getRuntimeField


/// <summary>
/// Parses fnName as an external prototype; if it is invalid, only a comment and a nil result are
/// written. Otherwise it builds the call text, binds ArgSet to the argument when the call reads it,
/// and writes currentState.BuiltInResult. The call's form depends on whether it is an operator,
/// lvalue, cast, property, new or plain method.
/// </summary>
private void MakeBuiltInCall (String fnName, Flattener.FlatArg arg)

   {/* the built-in call gets its argument from the currentState.ArgSet, which
       is placed there by an earlier action
      */
    NetPath.NetPathInfo npi;
    npi = new NetPath.NetPathInfo (fnName);
    if (npi.WrongnessInfo!=null)
       {// emit comment
        CurrentText.WriteLine ("  // Invalid external prototype: \"{0}\" ({1})",
                               fnName,
                               npi.WrongnessInfo
                              );
        CurrentText.WriteLine ("  currentState.BuiltInResult = Lanlador.NilValue;");
        return;
        };
    
    /* format for external calls:
       // builtin "class::method<prototype>"
       // builtin "property::method<prototype>"
       // builtin "new::class<prototype>"

       cs: method (args) //if arg is "void"
       cs: class method (args) // if class-name prefix (no "::")
       cs: argValue . method (args) // if method prefix
       cs: property = argValue // if no prototype (not even "()">
       cs: returnValue method (args) // if return is "void"
       cs: returnValue method // if return but no args
       cs: returnValue = newclass (args) // if "new" method
       cs: (cast) value // if cast
    */
    String call = npi.Name;
    // Counts tuple slots already used, so each later argument reads the next field. Example: a
    // virtual method with two parameters reads the receiver from slot 1 and the parameters from
    // slots 2 and 3.
    Int32 ArgumentsConsumed = 0; // total for this call, including object parts

    CsEmitter.ArgRepr retv;
    
    // The escaped location is passed to CoerceOut for checked casts.
    String eloc = Utilities.Utility.CsEscape (arg.Where.ToString ());
    if (npi.IsVirtual)
       {ArgumentsConsumed = 1;
        // Virtual calls take their receiver from tuple slot 1, cast to the declaring class.
        call = "(" + 
               CoerceOut (npi.ClassType.Name,
                         GetRuntimeField ("currentState.ArgSet", 
                                          Utilities.Utility.TupleFieldName (1),
                                          arg.Where),
                         eloc) +
               ")";
        // An indexer is applied to the receiver directly, so no member name is added.
        if (!npi.IsIndexed)
          {call = call + "." + npi.UnpropertyName;};
       };    
    // The index comes from the next slot, cast to the first parameter type.
    if (npi.IsIndexed)
       {ArgumentsConsumed = ArgumentsConsumed + 1;
        call = call +
               " [" +
               CoerceOut (npi.ArgumentTypes[0].Name, 
                         GetRuntimeField ("currentState.ArgSet", 
                                          Utilities.Utility.TupleFieldName (ArgumentsConsumed),
                                          arg.Where),
                         eloc) +
               "]";
       };
    // Written before any statement that reads ArgSet; a property or field access with no receiver
    // and no arguments skips it.
    if (npi.IsVirtual || npi.IsCast || 
        (npi.ArgumentTypes!=null && npi.ArgumentTypes.Length>0))
       {// emit binding of argument for Built-in call
        // ArgSet holds the whole argument, and the tuple fields read above are taken from it.
        CurrentText.WriteLine ("  " + "currentState.ArgSet" + " = " + EmitArg (arg) + ";");
       };
    // An operator reads slots 1 and 2 and looks up its symbol by name. Example: "Addition" gives
    // "(x + y)", each operand cast to its parameter type.
    if (npi.IsOperator)
       {retv = new CsEmitter.ArgRepr ("object", 
               "(" + 
              CoerceOut (npi.ArgumentTypes[0].Name,
                         GetRuntimeField ("currentState.ArgSet", 
                                          Utilities.Utility.TupleFieldName (1),
                                          arg.Where),
                         eloc) + 
               " " + CsOperators [npi.UnpropertyName] + " " +
               CoerceOut (npi.ArgumentTypes[1].Name,
                         GetRuntimeField ("currentState.ArgSet", 
                                          Utilities.Utility.TupleFieldName (2),
                                          arg.Where),
                         eloc) +
               ")"
              );
       }
    else if (npi.IsLhs)
       {CurrentText.WriteLine ("  " + call + " = " + 
                               CoerceOut (npi.ArgumentTypes[npi.ArgumentTypes.Length-1].Name,
                                          GetRuntimeField ("currentState.ArgSet", 
                                                           Utilities.Utility.TupleFieldName 
                                                                (ArgumentsConsumed + 1),
                                                           arg.Where),
                                          eloc) + 
                               ";");
        // The assignment has already been written, using the slot after those consumed and the
        // last parameter type; the call itself yields nil.
        retv = new CsEmitter.ArgRepr ("LanladorFrame", "Lanlador.NilValue");
       }
    else if (npi.IsCast)
       {retv = CoerceIn ("object",
                        "(" + "(" + npi.ResultType.Name + ") " + 
                         CoerceOut (npi.ClassType.Name, 
                                    false,
                                    GetRuntimeField ("currentState.ArgSet", 
                                                     Utilities.Utility.TupleFieldName (1),
                                                     arg.Where),
                                    eloc) + ")"
                        );
       }
    else if (npi.IsProperty || npi.ArgumentTypes==null)
       {retv = CoerceIn ((npi.ResultType.Name), call);
       }
    else 
       {// we emit a call, possibly check exceptions, and then assign the
        // result (if not void), to the currentState.BuiltInResult

        String callText = call + " (";
        // Slot numbers continue from ArgumentsConsumed, so a virtual method's first parameter is
        // slot 2 and a static method's is slot 1.
        for (int j = 0; j < npi.ArgumentTypes.Length; j++)
           {ArgumentsConsumed = ArgumentsConsumed + 1;
            callText = callText + ((j>0)?",":"") +
                       CoerceOut (npi.ArgumentTypes[j].Name, 
                                  GetRuntimeField ("currentState.ArgSet",
                                                   Utilities.Utility.TupleFieldName 
                                                        (ArgumentsConsumed),
                                                   arg.Where),
                                  eloc);
           };
        // The finished call text is used below as a constructor, a statement or a value, depending
        // on the prototype.
        callText = callText + ")";
        // Constructors take the class's own type as their result type.
        if (npi.IsNew)
          {retv = CoerceIn ((npi.ClassType.Name), "new " + callText);
           }
        else if (npi.ResultType.Name=="void")
          {// special case
           // A void call cannot be a value, so it is written as a statement and the result becomes
           // nil.
           CurrentText.WriteLine ("  " + callText + ";");
           retv = new CsEmitter.ArgRepr ("LanladorFrame", "Lanlador.NilValue");
           }
        else
          {retv = CoerceIn ((npi.ResultType.Name), callText);
           };
       };
   
    // Every valid prototype ends here, so BuiltInResult is always written once per call.
    CurrentText.WriteLine ("  " + "currentState.BuiltInResult" +  " = " + 
                            retv . RhsValue + 
                            ";");
    
    } // end of MakeBuiltInCall

//////////////////////////////////////////////////



private class ArgRepr
{public String ArgType; // a type string representation
 /// <summary>
 /// Value expression, always set.
 /// </summary>
 public String RhsValue; // a suitable value expression for it (rhs of assign)
 /// <summary>
 /// A null value marks the argument as not assignable, and FlatSet then prints an error instead of
 /// writing code.
 /// </summary>
 public String LhsValue; // the corresponding lvalue expression (or null) (lhs of assign)
 /// <summary>
 /// When set, LhsValue is an open call prefix; the source value goes between it and this suffix.
 /// </summary>
 public String LhsSuffix; // not null if here are one or more args in expression
    
 /// <summary>
 /// Builds a plain value with no lvalue, as used by CoerceIn and MakeBuiltInCall.
 /// </summary>
 public ArgRepr (String t, String v)
   
   {ArgType = t;
    RhsValue = v;
    LhsValue = null;
    LhsSuffix = null;
   } // end of argument representation
 
 /// <summary>
 /// Chooses the type and expressions by the argument's runtime type; unknown types are reported and
 /// become nil.
 /// </summary>
 public ArgRepr (Flattener.FlatArg a)

   {LhsValue = null;
    LhsSuffix = null;
    // Throw is both readable and assignable.
    if (a is Flattener.FlatThrowArg)
        
        {ArgType = "LanladorCont";
         RhsValue = "currentState.Throw";
         LhsValue = "currentState.Throw";}

    else if (a is Flattener.FlatExceptionHandlerArg)
     
        {Flattener.FlatExceptionHandlerArg fa = (Flattener.FlatExceptionHandlerArg) a;
         ArgType = "LanladorCont";
         // A null Expr means the current handler; otherwise it is the _0ExceptionHandler member of
         // the expression cast to LanladorCont.
         if (fa.Expr==null) 
            {RhsValue = "currentState.ExceptionHandler";
             LhsValue = "currentState.ExceptionHandler";
            }
         else
            {RhsValue = CsEmitter.EmitArg ("LanladorCont", fa.Expr) + "._0ExceptionHandler";
             LhsValue = CsEmitter.EmitArg ("LanladorCont", fa.Expr) + "._0ExceptionHandler";
            };
        }

    else if (a is Flattener.FlatNilArg)
        
        {ArgType = "LanladorFrame";
         RhsValue = "Lanlador.NilValue";
	 LhsValue = "Lanlador.NilValue";
        }

     else if (a is Flattener.FlatFieldArg)
        
        {Flattener.FlatFieldArg fa = (Flattener.FlatFieldArg) a;
         // Field values are untyped objects, read and written through runtime helpers on the frame
         // expression.
         ArgType = "object";
         //make the expression while "currentState points to the link"
         String frame = CsEmitter.EmitArg (fa.Expr);
	 // The field name is nameized like frame field declarations, then escaped for the string
	 // literal.
	 String frameSpec = "\"" + Utilities.Utility.CsEscape(Utilities.Utility.CsNameize(fa.Name)) + "\""
	                    
;
         // Under 'd', the checked accessors also receive the source location for error messages.
         if (CsEmitter.CodeEmittingOptions.ContainsKey ('d'))
            {String errorSpec = "\"" + Utilities.Utility.CsEscape(fa.Where.ToString()) + "\"";
             RhsValue = "Lanlador.CheckedLocalGet (" + frame + ", " + frameSpec + ", " + errorSpec + ")";
             LhsValue = "Lanlador.CheckedLocalSet (" + frame + ", " + frameSpec + ", ";
             LhsSuffix = ", " + errorSpec + ")";
            }
         else
            {RhsValue = "Lanlador.GetFieldValue (" + frame + ", " + frameSpec + ")";
             LhsValue = "Lanlador.SetFieldValue (" + frame + ", " + frameSpec + ", ";
             LhsSuffix = ")";
            };
         }
             
    else if (a is Flattener.FlatParentArg)
       
       {Int32 links = ((Flattener.FlatParentArg) a).Levels;
        
        // n.b. _0Frame fields are named like local variables
        // (they can't be hidden since they must appear in inner closures)
	
        RhsValue = "currentState.Self";
	// Zero levels is Self itself. Under 'k', the value is read from the link field _0_F{levels}
	// stored by the frame constructor. Otherwise the _0Frame chain is followed: 3 gives
	// "currentState.Self._0Frame._0Frame._0Frame", and 8 or more uses GetParent.
	if (links>0)
          {if (CsEmitter.CodeEmittingOptions.ContainsKey ('k'))
             {// extended way, to catch more errors
	      if (CsEmitter.CodeEmittingOptions.ContainsKey ('d'))
		{RhsValue = "Lanlador.CheckedLocalGet (currentState.Self, " +
			     "\"_0_F" + links + "\", " + 
			     "\"" + Utilities.Utility.CsEscape (a.Where.ToString ()) + "\"" +
			     ")";
		 }
              else
	        {RhsValue = "Lanlador.GetFieldValue (currentState.Self, \"_0_F" + links + "\")";
	        }
	     }
	  else if (links<8)
	     {// direct access: none if links=0, 1 for 1, 2 for 2, etc.
	      for (int i = 0; i<links; i++)
                 {RhsValue = RhsValue + "._0Frame";};
	     }
          else 
             {RhsValue = "currentState.GetParent (" + links + ")";
	     };
	  };

        // Every parent reference is typed as a frame.
        ArgType = "LanladorFrame";
	}

   else if (a is Flattener.FlatNumberArg)
        
        {ArgType = "Int64";
         // The extra parentheses keep a negative literal intact under the cast.
         RhsValue = "((Int64) (" + ((Flattener.FlatNumberArg) a).IntegerValue + "))";
        }
       
   else if (a is Flattener.FlatStringArg)
        
        {ArgType = "String";
         // The text is escaped before being placed inside quotes.
         RhsValue = "\"" + 
                    Utilities.Utility.CsEscape (((Flattener.FlatStringArg) a).Text) + 
                    "\"";
        }

   else if (a is Flattener.FlatFrameResultArg)
        
        {ArgType = "object";
         // Assignable, so FlatSet can store into it.
         RhsValue = "currentState.FrameResult";
         LhsValue = "currentState.FrameResult";
        }
       
   else if (a is Flattener.FlatBuiltInResultArg)
        
        {ArgType = "object";
         // Assignable, so FlatSet can store into it.
         RhsValue = "currentState.BuiltInResult";
         LhsValue = "currentState.BuiltInResult";
        }
       
   else if (a is Flattener.FlatContArg)
          
        {ArgType = "object";
         // No lvalue, so ContArg cannot be a FlatSet target.
         RhsValue = "currentState.ContArg";
        }
   
   else if (a is Flattener.FlatContRefArg)
  
        {ArgType = "LanladorCont";
         // Each use creates a new continuation object bound to currentState.
         RhsValue = "new " + ((Flattener.FlatContRefArg) a).Label + " (currentState)";
        }
       
   else if (a is Flattener.FlatDoneArg)
        
        {ArgType = "LanladorCont";
         RhsValue = "Lanlador.DoneValue";
        }
       
   else if (a is Flattener.FlatComplexResultArg)
        
        {ArgType = "string";
         RhsValue = "currentState.Self._0Result";
        }

   else if (a is Flattener.FlatHistoryPushArg)
	
	{ArgType = "object";
	 // Each evaluation calls PushHistory with the escaped id.
	 RhsValue = "currentState.PushHistory (\"" +
		    Utilities.Utility.CsEscape (((Flattener.FlatHistoryPushArg) a).Id) + 
		    "\")";
	}

   else 
     {Where.Location.Error ("Unrecognized argument type in C# code: " + a.ToString(),
                            a.Where
                           );
      // The fallback is a nil value, with the argument text kept in a comment.
      ArgType = "LanladorFrame";
      RhsValue = "Lanlador.NilValue /* " + a.ToString() + " */";
     };
   } // end of argument representation
} // end of argument emitter (class)
} // end of cs emitter (class)
} // end of Emit-Cs package
