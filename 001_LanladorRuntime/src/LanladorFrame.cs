/*
 * A frame is a continuation whose public fields hold its variables: calling it jumps to the
 * continuation stored in its `_00callable` field, and ToString lists those fields through
 * reflection. The shared `_0SpecialFields` table names the bookkeeping members that the listing
 * skips. Field listing is throttled against the global `Lanlador.MaxPrintCount`.
 */
using System.Collections;
using System.Reflection;


namespace LanladorRuntime {
  class LanladorFrame: LanladorCont {

/**  Runtime bookkeeping fields/methods (names start with _0)  **/

    public long        _0LastPrintCount;
    public string       _0Where;
    public string       _0Result;

    /// <summary>
    /// Only the keys matter; the values are all null. `GetFields ()` also returns this public
    /// static field, so it has to be listed here too.
    /// </summary>
    public static Hashtable    _0SpecialFields;


    public LanladorFrame (LanladorState s, string w) : base (s)
                                            { 
      this._0LastPrintCount = 0; 
      this._0Where = w;
      this._0Result = "";
    }

    public LanladorFrame () { 
      this._0LastPrintCount = 0; 
      this._0Where = "???";
      this._0Result = "";
    } // ctor

    static LanladorFrame ()
    {
      _0SpecialFields = new Hashtable ();
      _0SpecialFields ["_0Frame"] = null;
      _0SpecialFields ["_0Throw"] = null;
      _0SpecialFields ["_0ExceptionHandler"] = null;
      _0SpecialFields ["_0LastPrintCount"] = null;
      _0SpecialFields ["_0Where"] = null;
      _0SpecialFields ["_0Result"] = null;
      _0SpecialFields ["_0AddToResult"] = null;
      _0SpecialFields ["_0CCall"] = null;
      _0SpecialFields ["_0SpecialFields"] = null;
    }
    
    
    public override void _0CCall (LanladorState s)
    {
    
      // The field is looked up on the runtime type, so each frame subclass supplies its own public
      // `_00callable`; this method sets NextCont and does not run it.
      FieldInfo f = this.GetType ().GetField ("_00callable");
      if (f == null) {
          throw (new System.Exception ("Attempt to get nonexistant " + 
          "field \"0callable\" of a " + Lanlador.TypeNameOf (this) + 
          " " + s.CCallWhere));
      } else {
        object next = f.GetValue (this);
        if (next is LanladorCont) {
          s.NextCont = ((LanladorCont) next);
        } else {
          throw (new System.Exception ("\"0callable\" field of a " + 
          Lanlador.TypeNameOf (this) + " isn't callable. " + s.CCallWhere));
        } // is the "0callable field" a continuation?
      } // f (GetField == null)
    } // ._0CCall

    public void _0AddToResult (object o)
    {
      if (o is string) {
        _0Result += (string) o;
      } else {
        // A boxed int cannot unbox to long, so ints and other non-long values are dropped without
        // a trace.
        try {
          _0Result += ((long) o).ToString ();
        } catch(System.InvalidCastException) {
        }
      }
    } // _0AddToResult ()

  /**  Return an informative string  **/

    public override string ToString ()
    {
      string s = this.GetType ().Name;

      if (Lanlador.ExtraInfo) {
        if (this._0Throw == null) {
          s += ".(no atEnd throw)";
        } else {
          s += "." + this._0Throw.GetType ().Name;
        }
        if (this._0Frame == null) {
          s += ".(no parent frame)";
        } else {
          s += "." + this._0Frame.GetType ().Name;
        }
        

      } // extra info? (verbose)

      // A frame lists its fields once per increment of MaxPrintCount. For example, at 0 nothing is
      // listed; after Crash raises it to 1, the first ToString lists the fields and sets the count
      // to 1, so a cyclic reference back to this frame prints only its type name.
      if (_0LastPrintCount < Lanlador.MaxPrintCount) {
      
        _0LastPrintCount = Lanlador.MaxPrintCount;

        //  Concatinate all the parameter strings
        string  sep = "";
        s += "(";
        foreach (FieldInfo f in this.GetType ().GetFields ()) {
          if (!_0SpecialFields.ContainsKey (f.Name)) {
            s += sep +
             Utilities.Utility.QuoteName (
               Utilities.Utility.UnCsNameize (f.Name)) +
               " = " + Lanlador.QuoteArg (f.GetValue (this));
            sep = ", ";
          } //if my field isn't one of the specials
        } // for
        s += ")";
        s += this._0Where;
      } // if haven't yet printed excessively

      return (s);
    } // ToString
    
  } // LanladorFrame
} // namespace LanladorRuntime
