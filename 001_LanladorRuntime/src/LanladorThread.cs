using System.Collections;
using System.Threading;
namespace LanladorRuntime {

  class LanladorThread {
    private LanladorState ThreadState;
    
    public  LanladorThread (LanladorCont c, object a)
    {
      ThreadState = new LanladorState ();
      ThreadState.ContArg = a;
      ThreadState.NextCont = c;
      ThreadState.InThread = true;
    } // .ctor

    public static Thread Create (LanladorCont c, object a)
    {
      return (new Thread (
        new ThreadStart (new LanladorThread (c, a).Start)));
    } // Create

    public void Start ()
    {
      Lanlador.CallContinuations (ThreadState);
      ThreadState.Unlink ();   // the thread's state goes with it
    } // Start
  } // LanladorThread

  //  Marker value for uninitialized slots; also used as the state list lock

  class LanladorUninitializedValue {
    public LanladorUninitializedValue () { }
  } // LanladorUninitializedValue

  //  PROTOCOL for Thread-Safe Refs

  //  Each ref owns a slot index into every state's ThreadSafeRefValues.
  //  Freed slots are kept on a free list and reused.

  class LanladorThreadSafeRef {

    private int RefId;

    public LanladorThreadSafeRefGet @get;  //  GET and SET can differ in "type",
    public LanladorThreadSafeRefSet @set;  //  so they're stored separately.

  // Claim a slot, reusing a freed one first.

    public LanladorThreadSafeRef (object v) 
    {
      Monitor.Enter (LanladorState.StateListLock);

      // Grab a slot...
      RefId = FirstFreeThreadSafeRef;
      
      if (RefId >= 0) {

        // The freelist holds the index of the next free slot
        FirstFreeThreadSafeRef = (int) FreeThreadSafeRefList[RefId];

        // mark ths slot as "claimed" (-2)
        FreeThreadSafeRefList[RefId] = -2;
      
      } else {
      
        // No freelist items; append to the list
        RefId = FreeThreadSafeRefList.Count;   // Next available slot

        FreeThreadSafeRefList.Add (-2);
          
      } // if freelist slot available
      
      Monitor.Exit (LanladorState.StateListLock);

      // At this point, we're guaranteed to have an empty slot:
      @get = new LanladorThreadSafeRefGet (RefId, v);
      @set = new LanladorThreadSafeRefSet (RefId);
    } // LanladorThreadSafeRef .ctor


  // Mark each registered state with an uninitialized value

    ~LanladorThreadSafeRef () 
    {
      LanladorState  state;
      
      Monitor.Enter (LanladorState.StateListLock);

      // Free the value of each state's instance of me:
      state = LanladorState.StateList;
      do {
        if (RefId < state.ThreadSafeRefValues.Count) {
          state.ThreadSafeRefValues[RefId] = LanladorState.Uninitialized;
        }
        state = state.Next;
      } while (state != LanladorState.StateList);

      // Free this slot
      FreeThreadSafeRefList[RefId] = FirstFreeThreadSafeRef;
      FirstFreeThreadSafeRef = RefId;

      Monitor.Exit (LanladorState.StateListLock);

    } // LanladorThreadSafeRef .dtor

    public override string ToString () 
    { 
      return ("LanladorThreadSafeRef#" + RefId.ToString ());
    }
    
  // Free list bookkeeping and values

    public static           int         FirstFreeThreadSafeRef = -1;
    public static           ArrayList   FreeThreadSafeRefList = new ArrayList ();
  } // class LanladorThreadSafeRef

  //  Intrinsic (cont). to read a thread-safe ref, and the cont. to write it:
  //  the value lives in slot RefId of the running state's ThreadSafeRefValues,
  //  so each thread has its own; a state that hasn't set it sees InitialValue.

  class LanladorThreadSafeRefGet : LanladorCont {

    public      int        RefId;
    public      object     InitialValue;
    public      LanladorThreadSafeRefGet (int id, object v) { RefId = id; InitialValue = v; }

    public override void  _0CCall (LanladorState s) 
    {
      s.NextCont = Lanlador.GetFieldValue (s.ContArg, "_00return");
      if (RefId < s.ThreadSafeRefValues.Count &&
          s.ThreadSafeRefValues[RefId] != LanladorState.Uninitialized) {
        s.ContArg = s.ThreadSafeRefValues[RefId];
      } else {
        s.ContArg = InitialValue;
      }
    } // _0CCall ()
  } // class LanladorThreadSafeRefGet

  class LanladorThreadSafeRefSet : LanladorCont {

    public      int        RefId;
    public      LanladorThreadSafeRefSet (int id) { RefId = id; }

    public override void  _0CCall (LanladorState s) 
    {
      while (s.ThreadSafeRefValues.Count <= RefId) {
        s.ThreadSafeRefValues.Add (LanladorState.Uninitialized);
      }
      s.ThreadSafeRefValues[RefId] = Lanlador.GetFieldValue ((
                             Lanlador.GetFieldValue (s.ContArg, 
                                               "_00args")), "_01");
      s.NextCont = Lanlador.GetFieldValue (s.ContArg, "_00return");
      s.ContArg = Lanlador.NilValue;
    } // _0CCall ()
  } // class LanladorThreadSafeRefSet

} // namespace LanladorRuntime
