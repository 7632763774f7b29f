using System;

namespace PatternMatching {
  /** The class <CODE>TestPattern</CODE> allows pattern matchers to test whether
    a given pattern would match in the given place, without trying to record
    matches. After a successful match it restores the input position.*/
public class TestPattern : Pattern
{ private Pattern PatternToMatch;
  public TestPattern ( Pattern p )
  { PatternToMatch = p;
  }

  public override bool Match ( MatchingInput m )
  { int start = m.Pos;
    if (PatternToMatch.Match ( m ) )
    { m.Pos = start ;
       return true;
    }
    else return false;
  }
}
/** The class <CODE>NotPattern</CODE> allows pattern matchers to test whether
    a given pattern would not match in the given place, without trying to record
    matches.*/
public class NotPattern : Pattern
{ private Pattern PatternToMatch;
  public NotPattern ( Pattern p )
  { PatternToMatch = p;
  }

  public override bool Match ( MatchingInput m )
  { int start = m.Pos;
    if (PatternToMatch.Match ( m ) )
    { return false;
    }
    else
    { m.Pos = start;
      return true;
    }
  }
}

/** SavePattern records the string matched by a pattern under a key. */
public class SavePattern : Pattern
{ private Pattern PatternToMatch; private String SavesKey;
  public SavePattern ( Pattern p, String s )
  { PatternToMatch = p; SavesKey = s;
  }
  public override bool Match ( MatchingInput m )
  { int start = m.Pos;
    if (PatternToMatch.Match ( m ) == true)
    { m.Saves[SavesKey] = m.Substring(start, m.Pos - start);
      return true;
    }
    else return false;
  }
}

/** AnotherPattern represents matching of a saved string. */

public class AnotherPattern : Pattern
{ private String SavesKey;
  public AnotherPattern ( Pattern p, String s )
  { SavesKey = s;
  }
  public override bool Match ( MatchingInput m )
  { if (m.Saves . Contains ( SavesKey ) == true )
    { String s = (String) m.Saves[ SavesKey ];
      if ( m.Substring(m.Pos, s.Length) == s )
      { m.Pos += s.Length;
        return true;
      }
    }
    return false;
  }
}

public class PosPattern : Pattern
{ private int Where;
  public PosPattern ( int p )
  { Where = p;
  }
  public override bool Match ( MatchingInput m )
  { if (Where >= 0)
    { return Where - m.Pos == 0;
    }
    else
    { return m.GetInputTo(m.Pos - Where) == m.Pos - Where - 1;
    }
  }
}

/** AndPattern combines two patterns and matches the first pattern followed
  by the second one. */
public class AndPattern : Pattern
{ private Pattern PatternToMatch1, PatternToMatch2;
  public AndPattern ( Pattern p1, Pattern p2 )
  { PatternToMatch1 = p1; PatternToMatch2 = p2;
  }
  public override bool Match ( MatchingInput m )
  { return PatternToMatch1 . Match ( m ) && PatternToMatch2 . Match ( m );
  }
}


/** OrPattern chooses the first of two possible matches as the input. */

public class OrPattern : Pattern
{ private Pattern PatternToMatch1, PatternToMatch2;
  public OrPattern ( Pattern p1, Pattern p2 )
  { PatternToMatch1 = p1; PatternToMatch2 = p2;
  }
  public override bool Match ( MatchingInput m )
  { return PatternToMatch1 . SafeMatch ( m ) || PatternToMatch2 . Match ( m );
  }
}

public class LetterPattern : Pattern
{ public LetterPattern (  )
  {
  }
  public override bool Match ( MatchingInput m )
  { String s = m.Substring(m.Pos, 1);
    if ( s.Length > 0 && Char.IsLetter(s, 0) )
    { m.Pos++;
      return true;
    }
    else return false;
  }
}

public class LowerPattern : Pattern
{ public LowerPattern (  )
  {
  }
  public override bool Match ( MatchingInput m )
  { String s = m.Substring(m.Pos, 1);
    if ( s.Length > 0 && Char.IsLower(s, 0) )
    { m.Pos++;
      return true;
    }
    else return false;
  }
}

public class UpperPattern : Pattern
{ public UpperPattern (  )
  {
  }
  public override bool Match ( MatchingInput m )
  { String s = m.Substring(m.Pos, 1);
    if ( s.Length > 0 && Char.IsUpper(s, 0) )
    { m.Pos++;
      return true;
    }
    else return false;
  }
}

public class DigitPattern : Pattern
{ public DigitPattern (  )
  {
  }
  public override bool Match ( MatchingInput m )
  { String s = m.Substring(m.Pos, 1);
    if ( s.Length > 0 && Char.IsDigit(s, 0) )
    { m.Pos++;
      return true;
    }
    else return false;
  }
}

public class HexDigitPattern : Pattern
{ public HexDigitPattern (  )
  {
  }
  public override bool Match ( MatchingInput m )
  { String s = m.Substring(m.Pos, 1);
    if ( s.Length > 0 )
    { if ( Char.IsDigit(s, 0) )
      { m.Pos++;
        return true;
      }
      else if ('A' <= s[0] && s[0] <= 'F' || 'a' <= s[0] && s[0] <= 'f')
      { m.Pos ++;
        return true;
      }
    }
    return false;
  }
}

public class WhiteSpacePattern : Pattern
{ public WhiteSpacePattern (  )
  {
  }
  public override bool Match ( MatchingInput m )
  { String s = m.Substring(m.Pos, 1);
    if ( s.Length > 0 && Char.IsWhiteSpace(s, 0) )
    { m.Pos++;
      return true;
    }
    else return false;
  }
}
}
