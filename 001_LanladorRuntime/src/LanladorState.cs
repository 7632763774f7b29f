using System;
using System.Collections;
using System.Threading;

namespace LanladorRuntime {

  class LanladorState {

  /**  Temporary values used while running an LANLADOR program.
   **/

    //  ==========  REGISTERS  ==========

    // Current frame and throw continuation
    public LanladorFrame     Self;
    public LanladorCont      Throw;

    // Results of the current frame and built-in
    public object FrameResult;
    public object BuiltInResult;

    /**  The current argument being passed from one cont to the other **/
    public object ContArg;

    /**  The next cont to call (see Lanlador.CallContinuations) **/
    public object NextCont;

    /**  Diagnostic: The last C# method that assigned a new
    **  value to this.NextCont.
    **/
    public string CCallWhere;

    /**  The argument being passed to NextCont  **/
    public object ArgSet;
    
    /**  The current exception handler cont  **/
    public LanladorCont ExceptionHandler;
    
    /**  A bit that is true iff we're running inside of an (create-thread  **/
    public bool InThread;

    /**  A bit that is true iff we're running a toplevel frame  **/
    public bool IsTopLevel;
    
    //  ==========  NON REGISTER DATA  ==========

    /**  Containers for thread-safe  reference cells.  **/
    public ArrayList ThreadSafeRefValues;

    /**  List of all active states.
    ***/

    public static LanladorState        StateList = null;
    public static LanladorUninitializedValue  Uninitialized = new LanladorUninitializedValue ();
    public static LanladorUninitializedValue  StateListLock = Uninitialized;

    public LanladorState Next;
    public LanladorState Previous;

    /**  Per-state Function call history  **/
    public ArrayList FunctionCallHistory;

    public LanladorState () {

      this.Self = Lanlador.NilValue;
      this.Throw = Lanlador.DoneValue;
      
      this.FrameResult      = Lanlador.NilValue;
      this.BuiltInResult    = Lanlador.NilValue;
      
      this.ContArg  = Lanlador.NilValue;
      this.NextCont = null;
      this.CCallWhere = "???";
      this.ArgSet   = null;
      
      this.ExceptionHandler = Lanlador.DefaultExceptionHandlerValue;
      
      this.InThread = false;    // Outside of thread create calls
                                // until proven otherwise.

      this.IsTopLevel = false;  // Outside of the main "outer Start ()" frame
    
      //  Add myself to end of StateList, handling initialization

      Monitor.Enter (StateListLock);
      if (StateList == null) {
        StateList = this;
        Next = this;
        Previous = this;
      } else {
        Next = StateList.Next;
        StateList.Next.Previous = this;
        StateList.Next = this;
        Previous = StateList;
      } // if uninitialized (LanladorState.StateList)
      Monitor.Exit (StateListLock);

      this.ThreadSafeRefValues = new ArrayList ();

      this.FunctionCallHistory = new ArrayList ();

    } // .ctor

    //  Takes this state off StateList; the list holds it until then.
    public void Unlink () {
      Monitor.Enter (StateListLock);
      this.Previous.Next = this.Next;
      this.Next.Previous = this.Previous;
      if (StateList == this) StateList = this.Next;
      Monitor.Exit (StateListLock);
    } // .Unlink

    public void Display () {

      //  Print interesting variables
      Lanlador.DisplayAsString ("Self",      this.Self);
      Lanlador.DisplayAsString ("Throw",     this.Throw);
      Lanlador.DisplayAsString ("FrameResult",   this.FrameResult);
      Lanlador.DisplayAsString ("BuiltInResult", this.BuiltInResult);

      Lanlador.DisplayAsString ("ContArg",   this.ContArg);
      Lanlador.DisplayAsString ("NextCont",  this.NextCont);
      Lanlador.DisplayAsString ("CCallWhere",  this.CCallWhere);
      Lanlador.DisplayAsString ("ArgSet",    this.ArgSet);
      Lanlador.DisplayAsString ("ExceptionHandler",  this.ExceptionHandler);

      if (this.IsTopLevel) {
        if (this.InThread) {
          Console.WriteLine ("State Kind = Top Level & Thread");
        } else {
          Console.WriteLine ("State Kind = Top Level");
        }
      } else if (this.InThread) {
        Console.WriteLine ("State Kind = Thread");
      } else {
        Console.WriteLine ("State Kind = Finalizer");
      } // if
      
      LanladorFrame  parent = this.Self;
      long    parentNumber = 1;
      
      while ((parent != null) && (parent != parent._0Frame)) {
      
        Console.WriteLine ("");
        if (parentNumber > Lanlador.MaxParentTrace) {
          Console.WriteLine ("more parents ...");
          break;
        }
        parent = parent._0Frame;
        Console.WriteLine ("Parent [{0}] = {1}", parentNumber, parent.ToString ());
        parentNumber += 1;
      } // while More parents
      
    } // .Display ()


    // Print the function call history

    public void History () {
      int i = 0;
    
      if (FunctionCallHistory.Count > 0) {
      
        Console.WriteLine ("");
        Console.WriteLine ("Function/Operator Call History:");
      
        while (i < FunctionCallHistory.Count) {
          int j;

          // Count the repetitions, if any
          for (j = i; (j < FunctionCallHistory.Count - 1) &&
                      (FunctionCallHistory[i] == FunctionCallHistory[j+1]);
                   j++) { };
        
          if (i < j) {
            Console.WriteLine ("[{0}-{1}] {2}", i, j,
              Lanlador.Stringify (FunctionCallHistory[i]));
          } else {
            Console.WriteLine ("[{0}] {1}", i,
              Lanlador.Stringify (FunctionCallHistory[i]));
          }

          i = j + 1;
        } // while i
      } else {
        Console.WriteLine ("No Function Call History");
      } // if FunctionCallHistory is (not (null)
      
    } // History

    public LanladorFrame GetParent (int n) {
      LanladorFrame p = Self;
      int i;
      for (i = 0;  i < n;  i++) {
        p = p._0Frame;
      } // for i
      return (p);
    } // GetParent()

    //  Push the history list without modifying it.  
    // 
    //  Note: This is far less efficient than it could be, and will
    //  most likely have to change if it starts getting used a lot.

    public object PushHistory (string where) {
      ArrayList history;
      history = (ArrayList) this.FunctionCallHistory.Clone ();
      this.FunctionCallHistory.Add (where);
    
      return (history);
    } // PushHistory ()

    //  Pop the history list set (via .Clone ()) by .PushHistory ()  
    //
    //  Note: This is far less efficient than it could be, and will
    //  most likely have to change if it starts getting used a lot.

    public void PopHistory (object historyList) {
      if (historyList is ArrayList) {
        this.FunctionCallHistory = (ArrayList) historyList;
      } else {
        throw (new System.Exception ("Invalid argument for PopHistory: " +
          Lanlador.Stringify (historyList)));
      } // if
    } // PopHistory

  } // LanladorState

//  ==============================================================  
  class Lanlador {

  /**  Named Global Values  **/
    public static LanladorFrame    NilValue;
    public static LanladorCont     DoneValue;
    public static LanladorCont     DefaultExceptionHandlerValue;
    
    public static long    CurrentTraceCount;
    public static long    MaxTraceCount;
    public static long    MaxPrintCount;
    public static long    MaxParentTrace;

    public static int   VerboseTermination;   // crash messages

    public static bool  DebuggingEnabled;   // backtrace dump too.
    public static bool  DisplayDoneValue;   // Only: -d

    public static bool  ExtraInfo;    // -e only

    public static int   ExitCode;   //  How to exit from main (argv[0])

    public static ArrayList LanladorArgs;  // Command line not used by flags
    
   
  
  /**  Named globals used only by crash () (and FieldOf stuff)  **/
    public static object  FieldObject;
    public static string  FieldName;
    public static object  FieldValue;

  /**  Some true and false values  **/
    public static object  NetNull;
    public static object  NetTrue;
    public static object  NetFalse;
    
  /**  Debugging: switches to turn off finalization after LANLADOR exceptions  **/
    public static bool DontFinalizeOnException;
    public static bool  DontFinalize;

    static Lanlador ()
    {
      DoneValue = new LanladorDone ();
      DefaultExceptionHandlerValue = new LanladorDefaultExceptionHandler ();
      NilValue = new LanladorNil (DoneValue);
      DoneValue._0Frame = NilValue;
      DefaultExceptionHandlerValue._0Frame = NilValue;

      CurrentTraceCount = 0;
      MaxTraceCount = long.MaxValue;
      MaxParentTrace = long.MaxValue;
      MaxPrintCount = 0;

      VerboseTermination = 4;
      DebuggingEnabled = false;
      DisplayDoneValue = false;
      ExitCode = 0;
      LanladorArgs = new ArrayList ();

      FieldObject = null;
      FieldName = "???";
      FieldValue = null;

      NetNull = null;
      NetTrue = true;
      NetFalse = false;

      DontFinalizeOnException = false;
      DontFinalize = false;
    } // static .ctor

    public static void  NotReached (string w)
    {
      throw (new System.Exception ("Reached what's supposed to be a " +
          "non-reachable location " + w));
    }

    public static void DisplayAsString (string id, object v) 
    {
      Console.WriteLine ("  " + id + " = " + QuoteArg (v));
    }

    public static void Crash (LanladorState s, System.Exception e) 
    {

    /**  Normal termination is reported only at full verbosity.
    **/
      if (e is LanladorDoneException) {
        if (VerboseTermination < int.MaxValue) {
          return;
        }
      } // if it's an LanladorDoneException
      
      if (ExitCode <= 0) {
        ExitCode = 1;
      } // if no exit code yet set
    
      Console.WriteLine ("");
      
      PatternMatching.MatchingInput  emsg;
      emsg = new PatternMatching.MatchingInput (e.ToString ());

      if (VerboseTermination <= 0) {
        VerboseTermination = 4;
      } // if

      if (emsg ^ (Utilities.Utility.TextP[0] & Utilities.Utility.EolP
                                )[0, VerboseTermination]) { }
      
      Console.WriteLine (emsg.AllMatched);
      Console.WriteLine ("");

      
      MaxPrintCount += 1;

      //  Print interesting variables
      DisplayAsString ("DoneValue", DoneValue);
      DisplayAsString ("NilValue",  NilValue);
      DisplayAsString ("NetNull",   NetNull);

      Console.WriteLine ("");
      DisplayAsString ("FieldObject", FieldObject);
      DisplayAsString ("FieldName",   FieldName);
      DisplayAsString ("FieldValue",  FieldValue);
      

      Console.WriteLine ("");
      s.Display ();

      s.History ();
      Console.WriteLine ("");
    } // .Crash ()


  /**  Written Values  **/

    public static string  QuoteArg (object arg) 
    {
      if (arg == null) {
        return ("null");
      } else if (arg is string) {
        return (Utilities.Utility.QuoteString ((string) arg));
      } else {
        return (arg.ToString ());
      }
    } // .QuoteArg ()

    public static void  WriteArg (string name, object arg) 
    {
      if (arg != null) {
        MaxPrintCount += 1;
      } // if not null

      Console.WriteLine ("  " + name + " = " + QuoteArg (arg));

    } // .WriteArg ()
    
    public static void CallContinuations (LanladorState s)
    {

      while (s.NextCont != null)  {
        LanladorCont c = (s.NextCont as LanladorCont);

        // If the continuation is not an LanladorCont, that means it's a return
        // value.  Fail ungracefully

        if (c == null) {
          Lanlador.MaxPrintCount += 1;
          Console.WriteLine ("");
          Console.WriteLine ("Failing CCall " + s.CCallWhere);
          WriteArg ("continuation", s.NextCont);
          WriteArg ("argument", s.ContArg);

          throw (new System.Exception ("Failing CCall " + s.CCallWhere));
        } // if the continuation isn't a C&C function

        s.NextCont = null;

        //  Fail gracefully for LANLADOR exceptions, not for .NET exceptions
        try {
          c._0CCall (s);

        //  LANLADOR Exception catch & cleanup
        } catch (LanladorDoneException) {

          s.NextCont = null;
          s.ExceptionHandler = DefaultExceptionHandlerValue;
  
        //  Kill requested catch & cleanup
        } catch (ThreadAbortException) {

          s.NextCont = null;
          s.ExceptionHandler = DefaultExceptionHandlerValue;
        
        //  .NET exception catch & cleanup
        } catch (System.Exception e) {

          // The default handler failing itself (as when the output is closed) ends the run.
          if (c == DefaultExceptionHandlerValue) { if (ExitCode <= 0) ExitCode = 1; break; }
          if (DontFinalizeOnException) {
            Lanlador.DontFinalize = true;
            s.NextCont = DefaultExceptionHandlerValue;
            s.ExceptionHandler = DefaultExceptionHandlerValue;
          } else {
            s.NextCont = s.ExceptionHandler;
            s.ExceptionHandler = s.ExceptionHandler._0ExceptionHandler;
            if (s.ExceptionHandler == null) {
              s.ExceptionHandler = DefaultExceptionHandlerValue;
            }  // if (s.ExceptionHandler == null)
          } // if DontFinalizeOnException
          
          s.ContArg = e;
          
        }  // Exception catch {} block
      } // while CCalls pending
    } // .CallContinuations ()
  

  /**  Diagnostics  **/
  
    public static void  TraceCode (string s) 
    {
      if (MaxTraceCount < 0) {
        // No  tracing
      } else if (CurrentTraceCount >= MaxTraceCount) {
        Console.WriteLine (">> Blew the maximum trace count!  Goodbye.");
        MaxTraceCount = long.MaxValue;
        throw (new LanladorDoneException ());
      } else {
        CurrentTraceCount += 1;
        Console.WriteLine (">> " + CurrentTraceCount.ToString () + s);
      } // if MaxTraceCount

    } // .TraceCode ()

    public static void  TraceArg (string n, object a)
    {
      if (MaxTraceCount < 0) {
        // No  tracing
      } else {
        MaxPrintCount += 1;
        Console.WriteLine (">> " + ((n != "") ? (n + " = ") : "= ") +
          ((a != null) ? a.ToString () : "null"));
      } // if MaxTraceCount
    } // TraceArg
  
    public static void TraceWhere (string w)
    {
      if (MaxTraceCount < 0) {
        // No  tracing
      } else {
        Console.WriteLine (">>        " + w);
      } // if MaxTraceCount
    } // TraceWhere
  

  
  /**  Command line and startup  **/
  
    public static void  ProcessCommandLine (string[]  args, long maxTrace) {
       
      CommandLine.CommandLineInfo  cli;

      cli = new CommandLine.CommandLineInfo (args);
  
      if (cli.IsYes ("tr", false)) {
        MaxTraceCount = cli.AsInt64 ("tr", maxTrace);
    
      } else {
        MaxTraceCount = -1;

      } // if -tr switch tracing enabled

      if (cli["v"] ^ (PatternMatching.Pattern.Digit ())[1]
                   & PatternMatching.Pattern.Pos (-1)) { // has int value
        VerboseTermination = Convert.ToInt32 (cli["v"]);
        if (VerboseTermination <= 0) {
          VerboseTermination = 1;
        }
      } else if (cli.IsYes ("v", false)) {   // has the weird switch
        VerboseTermination = int.MaxValue;
      }

      DebuggingEnabled = cli.IsYes ("d", false);
      
      ExtraInfo = cli.IsYes ("e", false);

      if (cli.IsYes ("u", false)) {
        MaxParentTrace = cli.AsInt64 ("u", 8);
      } else if (cli.IsYes ("u", true)) {
        MaxParentTrace = long.MaxValue;
      } else {
        MaxParentTrace = 0;
      } //  Unwind switches

      if (cli.IsYes ("d", false)) {
        DisplayDoneValue = true;
      }

      if (cli.IsYes ("f", false)) {
        DontFinalizeOnException = true;
      }

      LanladorArgs = new ArrayList ();
      foreach (string s in cli.UnnamedValues) {
        LanladorArgs.Add (s);
      }
      if (cli.TrailingValues != null) {
        foreach (string s in cli.TrailingValues) {
          LanladorArgs.Add (s);
        }
      }

    } // ProcessCommandLine ()
  
  
  /**  Utility Functions  **/
  
    public static object UnBool (bool x, object ifYes, object ifNo)
    {
      return (x ? ifYes : ifNo);
    } // .UnBool ()
    
    public static string TypeNameOf (object v)
    {
      if (v is LanladorFrame) {
        return ("frame:" + v.GetType ().Name);
      } else if (v is LanladorCont) {
        return ("cont:" + v.GetType ().Name);
      } else if (v == null) {
        return ("null");
      } else {
        return (v.GetType ().Name);
      }
    } // TypeNameOf
    
    public static object GetFieldValue (object f, string n)
    {
      FieldObject = f;
      if (f == null) {
        throw (new System.Exception ("Attempt to get field " + 
          "\"" + n + "\" of null object."));
      } else {
        System.Reflection.FieldInfo  fi = f.GetType ().GetField (n);
        if (fi == null) {
          throw (new System.Exception ("Attempt to get nonexistant " + 
          "field \"" + n + "\" of a " + TypeNameOf (f)));
        } else {
          return (fi.GetValue (f));
        } // if we can't find it
      } // if the object was null
    } // GetFieldValue ()

    public static string GetFieldName (string n)
    {
      return (Utilities.Utility.CsNameize (n));
    } // GetFieldName ()

    public static void SetFieldValue (object f, string n, object v)
    {
      FieldObject = f;
      if (f == null) {
        throw (new System.Exception ("Attempt to set field " + 
          "\"" + n + "\" of null object."));
      } else {
        System.Reflection.FieldInfo  fi = f.GetType ().GetField (n);
        if (fi == null) {
          Console.WriteLine (">> Attempt to set nonexistant field:");
          Console.WriteLine (">> f = " + f.ToString ());
          Console.WriteLine (">> n = \"" + n + "\"");
          Console.WriteLine (">> v = " + ((v != null) ? v.ToString () : "null"));
          Console.WriteLine (">> FieldObject = " + FieldObject.ToString ());
          Console.WriteLine (">> f.GetType () = {0}", f.GetType ());
          throw (new System.Exception ("Attempt to set nonexistant field " + 
          "\"" + n + "\"."));
        } else {
          fi.SetValue (f, v);
        } // f (GetField == null)
      } // if the object was null
    } // SetFieldValue ()

      
  /**  Checked field read (RHS) and write (LHS) of a frame; `w` is the
  ***  location reported when the field is missing.
  **/
    public static object CheckedLocalGet (object frame, string name, string w)
    {
      System.Reflection.FieldInfo  fi = ((frame == null) ? null :
                        frame.GetType ().GetField (name));
      if (fi != null) {
        return (fi.GetValue (frame));
      } else {
        FieldObject = frame;
        MaxPrintCount += 1;
        Console.WriteLine ("");
        Console.WriteLine ("Failing Property Access (rhs) " + w);
        WriteArg ("frame", frame);
        Console.WriteLine ("  name = " + Utilities.Utility.QuoteName (name));

        throw (new System.Exception ("Failing Property Access (rhs) " +
          "to " + Utilities.Utility.QuoteName (name) + " " + w));
      } // if it couldn't find the field
    } // .CheckedLocalGet ()

    public static void  CheckedLocalSet (object frame, string name, 
                                                       object v, string w)
    {
      System.Reflection.FieldInfo  fi = frame.GetType ().GetField (name);
      if (fi != null) {
        fi.SetValue (frame, v);
      } else {
        FieldObject = frame;
        FieldValue = v;
        MaxPrintCount += 1;
        Console.WriteLine ("");
        Console.WriteLine ("Failing Property Access (lhs) " + w);
        WriteArg ("frame", frame);
        Console.WriteLine ("  name = " + Utilities.Utility.QuoteName (name));

        throw (new System.Exception ("Failing Property Access (lhs) " +
          "to " + Utilities.Utility.QuoteName (name) + " " + w));
      } // if it couldn't find the field
    } // .CheckedLocalSet ()

    public static object CheckedValueType (string kind, object arg, string w)
    {
      if (((kind == "string") && ((arg is string) || (arg == null))) ||
          ((kind == "int64")  && (arg is long)) ||
          ((kind == "int32")  && (arg is int)) ||
          (kind == "object")) {
        return (arg);
      } else if ((kind == "int32") && (arg is long)) {
        try {
          return (checked ((int) (long) arg));
        } catch(System.OverflowException) {
          //  Failed to cast 64 bit integer to a 32 bit integer.  Tough luck.
          //  DROP TO BOTTOM on failure.
        } // Tough luck
      } // try stripping the top 32 bits

      /**  Type mismatch that cannot be rectified: Fail  **/
      MaxPrintCount += 1;
      Console.WriteLine ("");
      Console.WriteLine ("Failing LANLADOR to .NET Type Conversion " + w);
      Console.WriteLine ("  required type = " + kind);
      WriteArg ("actual value (" + TypeNameOf (arg) + ")", arg);
      throw (new System.Exception ("Failing Type Conversion to " + 
        kind + " " + w));    
    } // .CheckedValueType ()
    
    
  /**  Intrinsic Functions **/
    
    public static string Stringify (object v) 
    {
      MaxPrintCount += 1;
      return ((v != null) ? v.ToString () : "null");
    } // .Stringify ()
    
    public static long Intify (object v)
    {
      if (v == null) return (0);   // nothing to convert

      try {
        return ((long) v);
      } catch (System.InvalidCastException) { }

      try {
        return ((int) v);
      } catch (System.InvalidCastException) { }
      
      try {
        //  Parse the string form: optional sign, optional 0x prefix
        //  and digits.
        string  s = v.ToString ();
        PatternMatching.MatchingInput  input
                    = new PatternMatching.MatchingInput (s);
        bool    neg = false;
        int     radix = 10;
        long    total = 0;
        long    digit;

   // Ignore leading whitespace
        if (input ^ (PatternMatching.Pattern.AnyOf (" \t"))[0]) { }
        
   // Sign
        if (input ^ (PatternMatching.Pattern.AnyOf ("-_"))) {
        
          neg = true;
          
        } else if (input ^ (PatternMatching.Pattern.Is ("+"))) {

          neg = false;

        } // if - sign
        
   // Ignore leading whitespace
        if (input ^ (PatternMatching.Pattern.AnyOf (" \t"))[0]) { }

   // Prefix
        if (input ^ (PatternMatching.Pattern.Is ("0x") |
                 PatternMatching.Pattern.Is ("0X") )) {
          radix = 16;
        } // If prefix

   // Convert a string of digits
        while (input ^ (PatternMatching.Pattern.Move ())) {
          digit = (long) Char.GetNumericValue (input.AllMatched[0]);
          if ((digit >= 0) &&
              (digit <= 9)) {
            total = (total * radix) + digit;
            
          } else if ((radix == 16) &&
              (input.AllMatched[0] >= 'a') &&
              (input.AllMatched[0] <= 'f')) {
            total = (total * radix) + input.AllMatched[0]
                  - ((long) 'a')
                  + 10;
            
          } else if ((radix == 16) &&
              (input.AllMatched[0] >= 'A') &&
              (input.AllMatched[0] <= 'F')) {
            total = (total * radix) + input.AllMatched[0]
                  - ((long) 'A')
                  + 10;
          } else {
            break;   // the number ends at the first character that is no digit
          } // if digit
        } // while convert

        // Apply sign
        if (neg) {
          total = -total;
        }
        
        return (total);
    
      } catch(System.InvalidCastException) {
        //  Failed to cast value to a string
        return (0);
      } // Tough luck
    } // .Intify ()
    

  // <
  //  Only values of the same IComparable type compare; anything else
  //  is not less-than.
  //
    public static bool LessThan (object a, object b)
    {
      return ((a is System.IComparable) && (b != null) &&
              (a.GetType () == b.GetType ()) && 
              (((System.IComparable) a).CompareTo (b) < 0));
    } // .LessThan
  
  // .Read
  //  Reads up to n bytes and returns them as a string of 8-bit chars.
  //
    public static string  LanladorRead (System.IO.FileStream s, int n) 
    {

      if (n <= 0) {
        return ("");
      } 
      
      //  FileStream only does I/O on bytes
      byte[]    cscontent = new Byte[n];
      int     count;
      
      count = s.Read (cscontent, 0, n);
      if (count <= 0) {
        return ("");
      } 

      //  Convert the bytes read into LANLADOR string components
      
      char[]    aflcontent = new Char[count];
      int     i;
      
      for (i = 0;  i < count;  i++) {
        aflcontent [i] = (char) cscontent [i];
      } // for convert next character
      
      return (new string (aflcontent));
    } // LanladorRead ()

  // .Write
    public static  void  LanladorWrite (System.IO.FileStream s, string  r) 
    {
      if (r != "") {
  
        //  FileStream only does I/O on bytes
        byte[] cscontent = new Byte[r.Length];
        int    i;
        
        //  Convert the LANLADOR string components into bytes
        for (i = 0;  i < r.Length;  i++) {
          cscontent [i] = (byte) (r[i] & 255);
        } // for convert next character
        
        s.Write (cscontent, 0, r.Length);
      } // if count nonzero
    } // LanladorWrite


  /**  Arithmetic Operators    **/
  
    public static long  Plus (long  a, long  b) { return (a + b); }
    
    public static long  Minus (long  a, long  b) { return (a - b); }

    public static long  Plus (long  a) { return (a); }
    
    public static long  Minus (long  a) { return (-a); }
    
    public static long  Times (long  a, long  b) { return (a * b); }
    
    public static long  DivToZero (long  a, long  b) { return (a / b); }
    
    public static long  RemToZero (long  a, long  b) { return (a % b); }
  } // Lanlador()

} // namespace
