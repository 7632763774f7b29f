using System;

namespace LanladorRuntime {

  class LanladorCont {
  
  /**  Terminology: `LanladorCont.Frame` is the _0Frame part of a C cont.  **/
    public LanladorFrame     _0Frame;
    public LanladorCont      _0Throw;
    public LanladorCont      _0ExceptionHandler;
    
  // Capture the current frame, throw and handler from the state
    public LanladorCont (LanladorState s) { 
      this._0Frame = s.Self; 
      this._0Throw = s.Throw; 
      this._0ExceptionHandler = s.ExceptionHandler;
    } 
    
    public LanladorCont () {
      this._0Frame = null;
      this._0Throw = this;
      this._0ExceptionHandler = Lanlador.DefaultExceptionHandlerValue;
    } // .ctor()

    public virtual void  _0CCall (LanladorState s) {
      // Do-nothing
    } // _0CCall ()

  /**  Return an informative string  **/

    public override string ToString ()
    {
      string s = this.GetType ().Name;

      if (Lanlador.ExtraInfo) {
        s += "(";
        if (this._0Throw == null) {
          s += "no throw";
        } else {
          s += "throw=" + this._0Throw.GetType ().Name;
        }
        if (this._0Frame == null) {
          s += ",no frame";
        } else {
          s += ",frame=" + this._0Frame.ToString ();
        }
        if (this._0ExceptionHandler == null) {
          s += ",no EH";
        } else {
          s += ",EH=" + this._0ExceptionHandler.GetType ().Name;
        }
        s += ")";
      } // extra info? (verbose)
      return (s);
    } // ToString

  } // class LanladorCont

  class LanladorDoneException : System.Exception {
    public LanladorDoneException (string s) : base (s) { }

    public LanladorDoneException () { } 
  } // LanladorDoneException


  //  The "Done" continuation -- also serves as the default Throw handler

  class LanladorDone : LanladorCont {

    public LanladorDone () { }
  
    public override void  _0CCall (LanladorState s)
    {
      if (!s.InThread) { // a thread's end prints nothing and sets no exit code
        if (Lanlador.DisplayDoneValue) {
   /** Print the termination value **/
          if (s.ContArg == null) {
            Console.WriteLine ("DONE = null");
          } else if (s.ContArg is string) {
            Console.WriteLine ("DONE = (String) \"{0}\"", 
                      Utilities.Utility.CsEscape ((string) s.ContArg));
          } else {
            Console.WriteLine ("DONE = ({0}) {1}", 
                      s.ContArg.GetType (), s.ContArg);
          } // if s.ContArg
        } // if DisplayDoneValue

        if (s.ContArg is string) {
          if (!Lanlador.DisplayDoneValue) {
            Console.WriteLine (s.ContArg);
          }
        } else if (s.ContArg is long) {
          int e = (int) (long) s.ContArg;
          if (e > Lanlador.ExitCode) {
            Lanlador.ExitCode = e;
          } // save off error code
        } else if (s.ContArg is int) {
          int e = (int) s.ContArg;
          if (e > Lanlador.ExitCode) {
            Lanlador.ExitCode = e;
          } // save off error code
        }
      }
      
      throw (new LanladorDoneException ());
    } // _0CCall
  } // LanladorDone


  //  The default Exception handler continuation.  Reports the exception
  //  if no other handler has been registered.

  class LanladorDefaultExceptionHandler : LanladorCont {

    public LanladorDefaultExceptionHandler () { }
   
    public override void  _0CCall (LanladorState s)
    {
      if (s == null) {
        Console.WriteLine ("Unhandled exception detected -- " +
          "no info available");
      } else { 
        Console.WriteLine ("Unhandled exception detected in {0} ({1}), " +
                                "exception ={2}", 
          (! s.IsTopLevel ? (! s.InThread ? "frame finalizer" : "thread")
                          : "main program"),
          s.CCallWhere,
          ((s.ContArg != null) ? "" : " null"));
        if (Lanlador.DebuggingEnabled) {
          s.Display ();
        } else if (s.ContArg != null) {
          Console.WriteLine (s.ContArg.ToString ());
        }
        s.History ();
      } // if no state
    
      if (Lanlador.ExitCode <= 0) {
        Lanlador.ExitCode = 1;
      } // if unhandled at the top-level
    } // _0CCall
  } // LanladorDefaultExceptionHandler

  class LanladorNil : LanladorFrame {

    public LanladorNil (LanladorCont c) {
      _0Frame = this;
      this._0Throw = c;
    }
  } // LanladorNil

  //  Exception carrying a returned value

  class LanladorReturn : System.Exception {
    public object Value;
    public LanladorReturn (object v) : base (((v != null) ? v.ToString () : 
                                                      "null"))
    {
      Value = v;
    }
  } // LanladorReturn Exception
  
  //  Return From continuations take the return continuation and the
  //  body arguments from their argument record

  class LanladorReturnFrom : LanladorCont {

    public LanladorReturnFrom () { }
  
    public override void  _0CCall (LanladorState s)
    {
      object retval;
      
      //  extract init and return fields from the LanladorReturnFrom continuation
      retval = Lanlador.GetFieldValue (s.ContArg, "_00return");
      
      s.ExceptionHandler = new LanladorReturnFromEH (retval,
                                               s.ExceptionHandler);
      s.NextCont = Lanlador.GetFieldValue (
                     Lanlador.GetFieldValue (s.ContArg, "_00args"), "_01");
      s.ContArg = new LanladorReturnFromArgs (Lanlador.NilValue, retval);
    }  // _0CCall

  } // LanladorReturnFrom
  
  
  //  Degenerate case of LanladorReturnFrom

  class LanladorReturnFrom0 : LanladorCont {

    public LanladorReturnFrom0 () { }
  
    public override void  _0CCall (LanladorState s)
    {
      object retval;
      
      //  extract init and return fields from the LanladorReturnFrom continuation
      retval = Lanlador.GetFieldValue (s.ContArg, "_00return");
      s.ExceptionHandler = new LanladorReturnFromEH (retval,
                                               s.ExceptionHandler);
      s.NextCont = Lanlador.GetFieldValue (s.ContArg, "_00args");
      s.ContArg = new LanladorReturnFromArgs (Lanlador.NilValue, retval);
    }  // _0CCall

  } // LanladorReturnFrom0

  //  Argument record passed on by LanladorReturnFrom

  class LanladorReturnFromArgs {
  
    public object _00args;
    public object _00return;
    
    public LanladorReturnFromArgs (object a, object r) 
    { 
      _00args = a; _00return = r; 
    }
  } // LanladorReturnFromArgs

  //  Pushed continuation for intercepting LanladorReturn exceptions and 
  //  returning their values.  

  class LanladorReturnFromEH : LanladorCont {
  
    object exit;
    LanladorCont exceptionHandler;

    public LanladorReturnFromEH (object e, 
                            LanladorCont h) {
      exit              = e;
      exceptionHandler  = h;
    } // designated constructor
    
    public override void  _0CCall (LanladorState s)
    {
      LanladorReturn  r = (s.ContArg as LanladorReturn);
      if (r != null) {
        s.ContArg = r.Value;
        s.NextCont = exit;
      } else {
        s.NextCont = exceptionHandler;
      }
    } // _0CCall ()
  } // LanladorReturnFromEH

  class  LanladorRef  {            //  Mutable Referent

  // Mutable cell shared by an LanladorRefGet and LanladorRefSet pair.

    object  CurrentValue;

    public  LanladorRef (object v)
    {
      CurrentValue = v;
    } // LanladorRef .ctor

    public object Value
    {
      get {
        return (CurrentValue);
      } // .get ()
      
      set {
        CurrentValue = value;
      } // .set ()
    } // .Value ()

    public override string ToString () 
    { 
      return ("LanladorRef(" + 
              ((CurrentValue != null) ? 
               (CurrentValue.ToString ()) : "null") + ")"); 
    }
  } // class LanladorRef

//==============================================================

  //  LanladorRefValue is the handle which holds both the Get and Set methods

  class   LanladorRefValue  {

  //  Public names for the get and set closures

    public LanladorRefGet    get;
    public LanladorRefSet    set;
  
    public LanladorRefValue (object v) 
    {
      LanladorRef    r = new LanladorRef (v);

      //  Both closures share the same referent
      this.get = new LanladorRefGet (r);
      this.set = new LanladorRefSet (r);
    } // LanladorRefValue .ctor

    public override string ToString () 
    { 
      return ("LanladorRefValue:" + this.get.baseref.ToString ()); 
    }

  } // class LanladorRefValue

  //  Intrinsic (cont). to read a value, and the cont. to write a value

  class LanladorRefGet : LanladorCont {

    public      LanladorRef     baseref;
    public      LanladorRefGet (LanladorRef r) { baseref = r; }

    public override void  _0CCall (LanladorState s) 
    {
      s.NextCont = Lanlador.GetFieldValue (s.ContArg, "_00return");
      s.ContArg = this.baseref.Value;
    } // _0CCall ()

     public override string ToString () 
     { 
       return ("LanladorRefGet:" + this.baseref.ToString ()); 
     }
  } // class LanladorRefGet

  class LanladorRefSet : LanladorCont {

    public      LanladorRef     baseref;
    public      LanladorRefSet (LanladorRef r) { baseref = r; }

    public override void  _0CCall (LanladorState s) 
    {
      this.baseref.Value = Lanlador.GetFieldValue ((
                             Lanlador.GetFieldValue (s.ContArg, 
                                               "_00args")), "_01");
      s.NextCont = Lanlador.GetFieldValue (s.ContArg, "_00return");
      s.ContArg = Lanlador.NilValue;
    } // _0CCall ()

     public override string ToString () 
     { 
       return ("LanladorRefSet:" + this.baseref.ToString ()); 
     }
  } // class LanladorRefSet
} // namespace LanladorRuntime
