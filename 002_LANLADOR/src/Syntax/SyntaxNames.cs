/*
 * Holds the information recorded for a name: NameDefinition keeps the name, optional argument
 * slots on its left and right, a string-keyed table of further definitions, and the location where
 * it was written. NamePart describes one argument slot by precedence, bracket pair, thunk flag and
 * argument name. A negative precedence marks a slot as absent, which is what the parameterless
 * NamePart constructor produces and what the display and ToString code test before printing a
 * side. DisplayOperator prints the whole tree of definitions reachable through NextOp, two spaces
 * deeper at each level.
 */
using System;
using System.Collections;
using Utilities;
using Where;

namespace Syntax {
public class NameDefinition {
  public String Name;

  public SynFrame DefiningFrame;

  public NamePart LeftArg;

  public NamePart RightArg;

  /// <summary>
  /// Values are cast to NameDefinition by DisplayOperatorPart, which recurses into each one, so
  /// every value stored here must be of that type.
  /// </summary>
  public Hashtable NextOp;

  public bool AutoOperator;

  /// <summary>
  /// Set to this by the constructor; display prints ",no def" when it is null and ",def=" plus the
  /// other name when it points at a different definition.
  /// </summary>
  public NameDefinition SelfDefinition;

	public Where.Location Where;

  /// <summary>
  /// Static, so switching it on makes the ToString of every NameDefinition add argument-slot and
  /// auto annotations.
  /// </summary>
  public static bool Verbose = false;

  /// <summary>
  /// Both slots default to a NamePart with precedence -1, so a name built this way takes no
  /// arguments on either side.
  /// </summary>
  public NameDefinition ( String name, Where.Location w ) : this( name, new NamePart(), new NamePart(), w ) { }
  public NameDefinition ( String name, NamePart left, NamePart right, Where.Location w )
  { Name = name;
    LeftArg = left;
    RightArg = right;
    AutoOperator = false;
    DefiningFrame = null;
    NextOp = new Hashtable ( );
    SelfDefinition = this;
		Where = w;
  }

  private void DisplayOperatorPart ( String indent )
  { if ( LeftArg . Precedence >= 0 )
    { LeftArg . DisplayArgumentPart ( indent );
    }
    Console . WriteLine (
      ">>{0}op={1}{2}{3}",
      indent, Name, ( AutoOperator == false ) ? "" : ", auto",
      ( SelfDefinition == null ) ? ",no def" :
        ( SelfDefinition == this ) ? "" : ",def=" + SelfDefinition.Name
    );
    if ( RightArg . Precedence >= 0 )
    { RightArg . DisplayArgumentPart ( indent );
    }
    foreach ( String s in NextOp . Keys )
    { ( ( NameDefinition ) ( NextOp [ s ] ) ) . DisplayOperatorPart ( indent + "  " );
    }
  }

  public void DisplayOperator ( String title )
  { Console . WriteLine ( ">> {0}: {1}", title, Name );
    DisplayOperatorPart ( "   " );
  }

  /// <summary>
  /// MemberwiseClone is shallow: the copy shares the NextOp table, both NamePart objects and the
  /// SelfDefinition reference with the original.
  /// </summary>
  public NameDefinition Clone ( )
  { return ( NameDefinition ) ( MemberwiseClone ( ) );
  }

  public override String ToString ( )
  { String result = Utility . QuoteName ( Name );
    if ( Verbose )
    { if ( LeftArg . Precedence >= 0 ) result = "/* " + LeftArg.ToString ( ) + " */ " + result;
      if ( AutoOperator ) result += " /* auto */";
      if ( RightArg . Precedence >= 0 ) result += " /* " + RightArg.ToString ( ) + " */";
    }
    return result;
  }
}

public class NamePart {
  /// <summary>
  /// Below zero means the slot is unused.
  /// </summary>
  public long Precedence;

  public String Opener;

  public String Closer;

  public bool IsThunk;

  public String OpName;

  public String ArgName;

  public NamePart ( ) : this ( -1, "", false, null ) { }

  public NamePart ( long p, String o, bool isthunk, String n )
  { OpName = null;
    Precedence = p;
    Opener = o;
    // Only the three bracket kinds, with or without a leading quote, keep their opener. Any other
    // opener string, null included, is replaced by "" with an empty closer.
    switch ( Opener )
    {
      case "(":
      case "'(":
        Closer = ")";
        break;

      case "{":
      case "'{":
        Closer = "}";
        break;

      case "[":
      case "'[":
        Closer = "]";
        break;

      default:
        Opener = "";
        Closer = "";
        break;
    }
    IsThunk = isthunk;
    ArgName = n;
  }

  public void DisplayArgumentPart ( String indent )
  { Console . WriteLine (
      ">>{0}[{1}{2}{3} {4}{5}]",
      indent,
      ( Precedence <= 0 ) ? "" : Precedence.ToString ( ),
      Opener, Closer, ArgName,
      ( IsThunk == false ) ? "" : " ()"
    );
  }

  public override String ToString ( )
  { String result;
    // The precedence is shown only when there is no bracket. For example, opener "(" with thunk
    // set gives "[() ()]" before any operator name is added.
    if ( Opener == "" )
    { result = Precedence . ToString ( );
    }
    else
    { result = Opener + Closer;
    }
    if ( ArgName != null ) result += " " + Utility . QuoteName ( ArgName );
    if ( IsThunk ) result += " ()";
    result = "[" + result + "]";
    if ( OpName != null ) result = Utility . QuoteName ( OpName ) + " " + result;
    return result;
  }

  /// <summary>
  /// Lowers the precedence by one unless it is already 1 or below: 5 becomes 4, while 1 and -1 stay
  /// as they are.
  /// </summary>
  public NamePart RightForm ( )
  { NamePart result = new NamePart ( ( Precedence <= 1 ) ? Precedence : Precedence - 1, Opener, IsThunk, ArgName );
    // Copied by hand because the constructor always resets OpName to null.
    result . OpName = OpName;
    return result;
  }
}
}
