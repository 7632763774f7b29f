/*
 * Defines the syntax tree nodes, each able to print itself as source text and as XML. Printing
 * first tries a one-line form: PrettyPrintInline returns a string, or null when a node has no
 * single-line form, and the static PrintTokenInline helpers pass that null upward, so a child that
 * needs several lines makes its parent take the multi-line PrettyPrint path. PrettyPrint takes
 * actualIndent for its first line and effectiveIndent as the level that continuation lines are
 * based on, plus hanging and nesting flags. The strings s1 and s2 are glued to the start of the
 * first printed line and the end of the last one, which lets a parent wrap a child in keywords or
 * brackets. RenderXML writes one indented element per node and recurses into its children.
 */
using System;
using System.IO;
using System.Collections;
using Utilities;
using Where;
namespace Syntax {

  public class SyntacticToken {
    public Where.Location Where;
    public SyntacticToken ( Where.Location w )
    { Where = w;
    }
    /// <summary>
    /// Renders at indent 0 into a StringWriter, so the result follows whatever PrettyPrint override
    /// the node has and may span several lines.
    /// </summary>
    public override string ToString ( )
    { StringWriter s = new StringWriter ( );
      PrettyPrint (
        s,
        0, 0,
        false, false,
        "", ""
      );
      return s.ToString ( );
    }

    public virtual void PrettyPrint ( 
      TextWriter outp,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s2
    )
    { string s = PrettyPrintInline ( );
      // A node with no inline form that does not override PrettyPrint prints "???" between the
      // wrap strings.
      if ( s == null ) Utility . PrintWithIndent ( outp, actualIndent, s1 + "???" + s2 );
      else             Utility . PrintWithIndent ( outp, actualIndent, s1 + s + s2 );
    }
    
    public static void PrettyPrint ( TextWriter outp, SyntacticToken t )
    { t.PrettyPrint ( outp, 0, 0, false, false, "", "" );
    }

    /// <summary>
    /// Null here means "no single-line form"; subclasses that can print on one line override it.
    /// </summary>
    public virtual string PrettyPrintInline ( )
    { return null;
    }

    public static string PrintTokenInline ( SyntacticToken expr, string s1, string s2 )
    { string ie = expr . PrettyPrintInline ( );
      // A null from the child makes the whole result null, so the caller falls back to multi-line
      // printing.
      if ( ie == null ) return null;
      else return s1 + ie + s2;
    }

    public static string PrintTokenInline
      (SyntacticToken first, SyntacticToken second, string s1, string s11, string s2)
    { string ifirst = first . PrettyPrintInline ( );
      if ( ifirst == null ) return null;
      // A catch or function in first place is put in parentheses before s11 is added. For example,
      // a ccall whose callee is a catch around e, with argument a, prints inline as "('catch:
      // e)'{a}".
      if ( first is SynCatch || first is SynFunction )
        ifirst = "(" + ifirst + ")";
      return PrintTokenInline ( second, s1 + ifirst + s11, s2 );
    }

    public static string PrintTokenInline
      (SyntacticToken first, ArrayList items, string s1, string s11, string s12, string s2)
    { string ifirst = first . PrettyPrintInline ( );
      if ( ifirst == null ) return null;
      if ( first is SynCatch || first is SynFunction )
        ifirst = "(" + ifirst + ")";
      return PrintTokenInline ( items, s1 + ifirst + s11, s12, s2 );
    }

    public static string PrintTokenInline ( ArrayList items, string s1, string s12, string s2 )
    { if ( items . Count == 0 ) return s1 + s2;
      string iitem0 = ( (SyntacticToken) (items[0]) ) . PrettyPrintInline ( );
      if ( iitem0 == null ) return null;
      string result = s1 + iitem0;
      for ( int ii = 1; ii < items.Count; ii ++ )
      { string item = ( (SyntacticToken) (items[ii]) ) . PrettyPrintInline ( );
        if ( item == null ) return null;
        result += s12 + item;
      }
      return result + s2;
    }

    public static void PrintToken (
      TextWriter outp,
      SyntacticToken first, ArrayList items,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s11, string s12, string s2
    )
    { string itemf = first . PrettyPrintInline ( );
      // If the first token fits on one line it is folded into the prefix and the list continues on
      // the same line. Otherwise the first token is printed on its own lines, and the list starts
      // on a new line one level below effectiveIndent, with s11 as its prefix.
      if ( itemf != null )
      { PrintToken ( 
          outp, items,
          actualIndent, effectiveIndent, HaveHanging, HaveNesting,
          s1 + itemf + s11, s12, s2
        );
      }
      else
      { first . PrettyPrint (
          outp,
          actualIndent, effectiveIndent,
          HaveHanging, HaveNesting,
          s1, ""
        );
        PrintToken ( 
          outp, items, effectiveIndent + 1, effectiveIndent, false, false, s11, s12, s2
        );
      }      
    }    

    public static void PrintToken (
      TextWriter outp, ArrayList items,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s12, string s2
    )
    { if ( items.Count == 0 )
      { Utility . PrintWithIndent ( outp, actualIndent, s1 + s2 );
        return;
      }
      if ( items.Count == 1 )
      { ( (SyntacticToken) ( items[0] ) ) . PrettyPrint (
          outp, actualIndent, effectiveIndent, HaveHanging, HaveNesting, s1, s2
        );
        return;
      }
      int nxtindent = effectiveIndent + 1;
      int startidx = 0;
      // An inline first item is glued to s1 together with the separator, and the loop then starts
      // at the second item, so the first two items share the first line.
      string itemf = ( (SyntacticToken) ( items[0] ) ) . PrettyPrintInline ( );
      if ( itemf == null ) itemf = "";
      else { startidx ++; itemf += s12; }
      // With nesting, continuation lines stay at effectiveIndent instead of going one level
      // deeper.
      if ( HaveNesting ) nxtindent = effectiveIndent;
      // Example: inline items a, b, c with "(", ";", ")" at effective indent 0 print "(a;b;" at
      // actualIndent and then "c)" at indent 1. Each item gets s12 as its suffix except the last,
      // which gets s2.
      for ( int ii = startidx; ii < items.Count; ii++ )
      { ( (SyntacticToken) (items[ii]) ) . PrettyPrint (
          outp,
          ( ii == startidx ) ? actualIndent : nxtindent,
          nxtindent,
          false, false,
          ( ii == startidx ) ? s1 + itemf : "",
          ( ii >= items.Count - 1 ) ? s2 : s12
        );
      }
    }

    /// <summary>
    /// Forwards to the node's own virtual PrettyPrint, so overrides pick the layout.
    /// </summary>
    public static void PrintToken (
      TextWriter outp,
      SyntacticToken expr,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s2
    )
    { expr . PrettyPrint (
        outp, actualIndent, effectiveIndent, HaveHanging, HaveNesting, s1, s2
      );
    }

    /// <summary>
    /// Placeholder comment for nodes that do not override RenderXML.
    /// </summary>
    public virtual void RenderXML ( TextWriter outp, int indent )
    { Utility.PrintWithIndent ( outp, indent, "<!-- SyntacticToken -->" );
    }
}

  /// <summary>
  /// Binds a name definition to the expression it is defined as.
  /// </summary>
  public class SynDef : SyntacticToken {
    public NameDefinition NameInfo;
    public SynExpr Expr;
    public SynDef ( NameDefinition nameInfo, SynExpr expr, Where.Location w ) : base (w)
    { NameInfo = nameInfo;
      Expr = expr;
      // The constructor does not throw on a missing name or expression. It writes an
      // internal-error line to the console and stores the values as given.
      if ( nameInfo == null || nameInfo.Name == null )
      { if ( expr == null )
        { Console . WriteLine ( "*** INTERNAL ERROR: 'def ***null*** : null ***" );
        }
        else
        { Console . WriteLine ( "*** INTERNAL ERROR: 'def ***null*** : ... ***" );
        }
      }
      else if ( expr == null )
      { Console . WriteLine ( "*** INTERNAL ERROR: 'def {0} : null ***", Utility . QuoteName ( nameInfo.Name ) );
      }
    }
    /// <summary>
    /// Builds a fresh NameDefinition with no argument slots for the given name.
    /// </summary>
    public SynDef ( String name, SynExpr expr, Where.Location w ) : base (w)
    { NameInfo = new NameDefinition ( name, w );
      Expr = expr;
    }

    public override void PrettyPrint (
      TextWriter outp,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s2
    )
    { if ( Expr == null )
      { Utility . PrintWithIndent (
          outp, actualIndent,
          s1 + "'def " + Utility . QuoteName ( NameInfo . Name ) + " : /***null***/" + s2
        );
      }
      else
      { Expr . PrettyPrint (
          outp, 
          actualIndent,
          ( !HaveHanging ) ? ( effectiveIndent + 1 ) : effectiveIndent,
          true, /* have hanging */
          false,
          s1 + "'def " + Utility . QuoteName ( NameInfo . Name ) + " : ",
          s2
        );
      }
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility . PrintWithIndent ( outp, indent, "<SynDef name=\"" + Utility . XMLEscape ( NameInfo . Name ) + "\">" );
      // The expression element is written only when there is one.
      if ( Expr != null ) Expr . RenderXML ( outp, indent + 1 );
      Utility . PrintWithIndent ( outp, indent, "</SynDef>" );
    }

  }

  public class SynExpr : SyntacticToken {
    public SynExpr ( Where.Location w ) : base ( w )
    {
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility.PrintWithIndent ( outp, indent, "<!-- SynExpr -->" );
    }
  }

  /** A simple do: a parenthesized sequence of expressions. */
  public class SynDo : SynExpr {
    public SynExpr[] Exprs;


    /// <summary>
    /// Copies the list into a new array; an element that is not a SynExpr makes CopyTo throw.
    /// </summary>
    public SynDo ( ArrayList e1, Where.Location w ) : base ( w )
    { SynExpr[] newExprs = new SynExpr[ e1 . Count ];
      e1 . CopyTo ( newExprs );
      Exprs = newExprs;
    }

    /// <summary>
    /// Stores the given array itself, so later changes to that array are seen by this node.
    /// </summary>
    public SynDo ( SynExpr[] e1, Where.Location w ) : base ( w )
    { Exprs = e1;
    }

    /// <summary>
    /// Inline form joins the expressions with semicolons in plain parentheses, for example "(a;b)".
    /// </summary>
    public override string PrettyPrintInline ( )
    { return SyntacticToken . PrintTokenInline ( Utility . MakeArrayList ( Exprs ), "(", ";", ")" );
    }

    public override void PrettyPrint (
      TextWriter outp,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s2
    )
    { SyntacticToken . PrintToken (
        outp, Utility . MakeArrayList ( Exprs ),
        actualIndent, effectiveIndent, HaveHanging, HaveNesting,
        s1 + "(", ";", ")" + s2
      );
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility . PrintWithIndent ( outp, indent, "<SynDo>" );
      foreach ( SynExpr e in Exprs ) e . RenderXML ( outp, indent + 1 );
      Utility . PrintWithIndent ( outp, indent, "</SynDo>" );
    }
  }

  /** A simple tuple: a parenthesized comma-seperated sequence of expressions. */
  public class SynTuple : SynExpr {
    public SynExpr[] Exprs;
    public SynTuple ( ArrayList e1, Where.Location w ) : base ( w )
    { SynExpr[] newExprs = new SynExpr[ e1 . Count ];
      e1 . CopyTo ( newExprs );
      Exprs = newExprs;
    }
     
    public SynTuple ( SynExpr[] e1, Where.Location w ) : base ( w )
    { Exprs = e1;
    }

    /// <summary>
    /// Differs from SynDo by the leading quote and the comma separator, for example "'(a,b)".
    /// </summary>
    public override string PrettyPrintInline ( )
    { return SyntacticToken . PrintTokenInline (
        Utility . MakeArrayList ( Exprs ), "'(", ",", ")"
      );
    }

    public override void PrettyPrint (
      TextWriter outp,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s2
    )
    { SyntacticToken . PrintToken (
        outp, Utility . MakeArrayList ( Exprs ),
        actualIndent, effectiveIndent, HaveHanging, HaveNesting,
        s1 + "'(", ",", ")" + s2
      );
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility . PrintWithIndent ( outp, indent, "<SynTuple>" );
      foreach ( SynExpr e in Exprs ) e . RenderXML ( outp, indent + 1 );
      Utility . PrintWithIndent ( outp, indent, "</SynTuple>" );
    }

  }

  public class SynCatch : SynExpr {
    public string Name;
    public SynExpr Expr;
    public string ThrowName;
    public SynCatch ( string n1, SynExpr e, string n2, Where.Location w ) : base ( w )
    { Name = n1;
      Expr = e;
      ThrowName = n2;
    }

    /// <summary>
    /// Prints "'catch: " before the expression, or "'catch " plus the quoted throw name and ": "
    /// when a throw name is set.
    /// </summary>
    public override string PrettyPrintInline ( )
    { return SyntacticToken.PrintTokenInline (
        Expr,
        "'catch" + ( ( ThrowName != null ) ?
          " " + Utility . QuoteName ( ThrowName ) : "" ) + ": " ,
        ""
      );
    }

    public override void PrettyPrint (
      TextWriter outp,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s2
    )
    { SyntacticToken . PrintToken (
        outp, Expr, 
        actualIndent, effectiveIndent,
        HaveHanging, HaveNesting,
        s1 + "'catch" +
        ( ( ThrowName != null ) ?" " + Utility . QuoteName ( ThrowName ) : "" )
        + ": ",
        s2
      );
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility . PrintWithIndent ( outp, indent,
        "<SynCatch" +
        ( ( ThrowName != null ) ?" name=\"" + Utility . XMLEscape ( ThrowName ) + "\"" : "" ) +
        ">"
      );
      Expr . RenderXML ( outp, indent + 1 );
      Utility . PrintWithIndent ( outp, indent, "</SynCatch>" );
    }
  }

  public class SynNotReturned : SynExpr {
    public SynExpr Expr;
    public SynNotReturned ( SynExpr e, Where.Location w ) : base ( w )
    { Expr = e;
    }
    public override string PrettyPrintInline ( )
    { return SyntacticToken.PrintTokenInline ( Expr, "/* not returned: */", "" );
    }

    public override void PrettyPrint (
      TextWriter outp,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s2
    )
    { SyntacticToken.PrintToken (
        outp, Expr, actualIndent, effectiveIndent,
        HaveHanging, HaveNesting,
        s1 + "/* not returned: */ ", s2
      );
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility . PrintWithIndent ( outp, indent, "<SynNotReturned>" );
      Expr . RenderXML ( outp, indent + 1 );
      Utility . PrintWithIndent ( outp, indent, "</SynNotReturned>" );
    }
  }

  public class SynBuiltInCall : SynExpr {
    public string FnName;
    public SynExpr Expr;

    public SynBuiltInCall ( string name, SynExpr args, Where.Location w ) : base ( w )
    { FnName = name;
      Expr = args;
    }

    /// <summary>
    /// A tuple argument is spread into a parenthesized, comma-separated list after the quoted
    /// function name. Any other argument is printed alone inside braces.
    /// </summary>
    public override string PrettyPrintInline ( )
    { if ( Expr is SynTuple )
      { return SyntacticToken . PrintTokenInline (
          Utility . MakeArrayList ( ( (SynTuple) Expr ) . Exprs ),
          Utility . QuoteString ( FnName ) + "(", ",", ")"
        );
      }
      else
      { return SyntacticToken . PrintTokenInline (
          Utility . MakeArrayList ( new object[] { Expr } ), 
          Utility . QuoteString ( FnName ) + "{", ",", "}"
        );
      }
    }

    public override void PrettyPrint (
      TextWriter outp,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s2
    )
    { if ( Expr is SynTuple )
      { SyntacticToken.PrintToken (
          outp, Utility . MakeArrayList ( ( (SynTuple) Expr ) . Exprs ), 
          actualIndent, effectiveIndent, HaveHanging, HaveNesting,
          s1 + Utility . QuoteString ( FnName ) + "(", ",", ")" + s2
        );
      }
      else
      { Expr . PrettyPrint (
          outp, actualIndent, effectiveIndent, HaveHanging, HaveNesting,
          s1 + Utility . QuoteString ( FnName ) + "{", "}" + s2
        );
      }
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility . PrintWithIndent ( outp, indent, "<SynBuiltIn name=\"" + Utility . XMLEscape ( FnName ) + "\">" );
      Expr . RenderXML ( outp, indent + 1 );
      Utility . PrintWithIndent ( outp, indent, "</SynBuiltIn>" );
    }
  }

  /// <summary>
  /// A block of definitions followed by a body expression and an optional 'atEnd expression.
  /// </summary>
  public class SynFrame : SynExpr {
    public ArrayList FrameDefs;
    public SynExpr Expr;
    public SynExpr AtEnd;
    public int FrameLevel;
    public ArrayList UsedOuterDefs, UsedOuterFrames;

    public SynFrame Parent;

    public SynFrame ( ArrayList d0, SynExpr e, SynExpr a, Where.Location w ) : base ( w )
    { FrameDefs = new ArrayList ( );
      AddDefs ( d0 );
      // A missing body becomes a SynSelf that refers to this frame, so a frame built here always
      // has a body.
      if ( e == null ) Expr = new SynSelf ( this, w );
      else             Expr = e;
      AtEnd = a;
      Parent = null;
      // Starts at -1 with no parent; RenderXML prints whatever level is stored.
      FrameLevel = -1;
      UsedOuterDefs = new ArrayList ( );
      UsedOuterFrames = new ArrayList ( );
    }

    /// <summary>
    /// Appends to the existing definitions; AddRange throws when it is given null.
    /// </summary>
    public void AddDefs ( ArrayList defs )
    { FrameDefs . AddRange ( defs );
    }

    public override string PrettyPrintInline ( )
    { if ( FrameDefs.Count == 0 && AtEnd == null )
      { return SyntacticToken.PrintTokenInline ( Expr, "{", "}" );
      }
      return null;
    }

    public override void PrettyPrint (
      TextWriter outp,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s2
    )
    { if (
        ( FrameDefs.Count == 0 &&
          AtEnd == null &&
          Expr is SynSelf
        )
      )
      { Utility . PrintWithIndent ( outp, actualIndent, s1 + "{'self}" + s2 );
      }
      else
      { string indent = "{ ";
        int nxtindent1 = actualIndent;
        int nxtindent = effectiveIndent + 1;
        if ( HaveNesting ) nxtindent = effectiveIndent;
        // With a non-empty prefix, "{" ends the prefix line and the definitions start on the next
        // line. Otherwise the first definition shares its line with "{ ".
        if ( s1 != "" )
        { Utility . PrintWithIndent ( outp, actualIndent, s1 + "{" );
          indent = "";
          nxtindent1 = nxtindent;
        }
        
        int numdefs = FrameDefs.Count;
        foreach ( SynDef def in FrameDefs )
        { numdefs --;
          def . PrettyPrint (
            outp, nxtindent1, nxtindent,
            false, false,
            indent, ( numdefs > 0 ) ? "" : ";"
          );
          // After the first item, later definitions and the body start with no prefix at the
          // continuation indent.
          indent = "";
          nxtindent1 = nxtindent;
        }
        if ( Expr == null )
        { Utility . PrintWithIndent ( outp, nxtindent, "# no frame body" );
        }
        else
        { Expr . PrettyPrint (
            outp,
            nxtindent1, nxtindent,
            false, false,
            indent, ""
          );
        }
        if ( AtEnd != null )
        { AtEnd . PrettyPrint (
            outp,
            effectiveIndent, nxtindent,
            false, false,
            "'atEnd ", ""
          );
        }
        // The closing brace goes on its own line at effectiveIndent and carries the caller's
        // suffix.
        Utility . PrintWithIndent ( outp, effectiveIndent, "}" + s2 );
      }
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility . PrintWithIndent ( outp, indent, "<SynFrame Level=\"" + FrameLevel . ToString ( ) + "\">" );
      foreach ( SynDef d in FrameDefs ) d . RenderXML ( outp, indent + 1 );
      Expr . RenderXML ( outp, indent + 1 );
      if ( AtEnd != null ) AtEnd . RenderXML ( outp, indent + 1 );
      Utility . PrintWithIndent ( outp, indent, "</SynFrame>" );
    }
  }

  /** This is the name that someone MIGHT have defined .. */
  public class SynName : SynExpr {
    public NameDefinition NameInfo;

    public SynName ( string n, Where.Location w ) : this ( new NameDefinition ( n, w ), w ) { }

    public SynName ( NameDefinition n, Where.Location w ) : base ( w )
    { NameInfo = n;
    }

    /// <summary>
    /// Uses NameDefinition.ToString, so the Verbose annotations also show up here.
    /// </summary>
    public override string PrettyPrintInline ( )
    { return NameInfo . ToString ( );
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility . PrintWithIndent ( outp, indent, "<SynName name=\"" + Utility . XMLEscape ( NameInfo . Name ) + "\"/>" );
    }
  }

  /** A 'ccall. */
  public class SynCCall : SynExpr {
    public SynExpr Expr1;
    public SynExpr Expr2;
    public SynExpr Expr3;
    /// <summary>
    /// The third expression is optional; the two-argument constructor leaves it null.
    /// </summary>
    public SynCCall ( SynExpr e, SynExpr a, SynExpr h, Where.Location w ) : base ( w )
    { Expr1 = e;
      Expr2 = a;
      Expr3 = h;
    }
    public SynCCall ( SynExpr e, SynExpr a, Where.Location w ) : base ( w )
    { Expr1 = e;
      Expr2 = a;
      Expr3 = null;
    }

    public override string PrettyPrintInline ( )
    { if ( Expr3 == null )
      { return SyntacticToken.PrintTokenInline (
          Expr1,
          Expr2, "", "'{", "}"
        );
      }
      else
      { return SyntacticToken . PrintTokenInline (
          Expr1,
          Utility . MakeArrayList ( new object[] { Expr2, Expr3 } ), "", "'{", ",", "}"
        );
      }
    }

    public override void PrettyPrint (
      TextWriter outp,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting,
      string s1, string s2
    )
    { bool cthrows = ( Expr1 is SynCatch || Expr1 is SynFunction );
      SyntacticToken . PrintToken (
        outp, Expr1,
        ( Expr3 != null )
          ? Utility . MakeArrayList ( new object[] { Expr2, Expr3 } )
          : Utility . MakeArrayList ( new object[] { Expr2 } ),
        actualIndent, effectiveIndent,
        HaveHanging, HaveNesting,
        s1 + ( ( cthrows == false ) ? "" : "("),
        ( ( cthrows == false ) ? "" : ") " ) + "'{", ",", "}" + s2
      );
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility . PrintWithIndent ( outp, indent, "<SynCCall>" );
      Expr1 . RenderXML ( outp, indent + 1 );
      Expr2 . RenderXML ( outp, indent + 1 );
			// The third expression is written only when it is present.
			if ( Expr3 != null ) Expr3 . RenderXML ( outp, indent + 1 );
      Utility . PrintWithIndent ( outp, indent, "</SynCCall>" );
    }
  }

  public class SynCCallWithEH : SynExpr {
    public SynExpr Expr;
    public SynCCallWithEH ( SynExpr e, Where.Location w ) : base ( w )
    { Expr = e;
    }

    /// <summary>
    /// Inline form is "'ccallWithEH " followed by the inline expression, or null when the
    /// expression has no inline form.
    /// </summary>
    public override string PrettyPrintInline ( )
    { return SyntacticToken.PrintTokenInline ( Expr, "'ccallWithEH ", "" );
    }

    public override void PrettyPrint (
      TextWriter outp,
      int actualIndent, int effectiveIndent, 
      bool HaveHanging, bool HaveNesting, 
      string s1, string s2
    )
    { SyntacticToken . PrintToken (
        outp, Expr, 
        actualIndent, effectiveIndent, HaveHanging, HaveNesting,
        s1 + "'ccallWithEH ", s2
      );
    }

    public override void RenderXML ( TextWriter outp, int indent )
    { Utility . PrintWithIndent ( outp, indent, "<SynCCallWithEH>" );
      Expr . RenderXML ( outp, indent + 1 );
      Utility . PrintWithIndent ( outp, indent, "</SynCCallWithEH>" );
    }
  }

}
