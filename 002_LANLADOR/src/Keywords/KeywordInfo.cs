/*
 * Builds two static tables that map keyword text to a category string: KEYWORD, SEPARATOR or
 * DECLARATION. The static constructor fills them once with reserved support on, and ResetKeywords
 * can rebuild both later. Each reset assigns new Hashtable objects, so a reference held from
 * before keeps the old contents.
 */
using System.Collections;

namespace Keywords
{
	public class KeywordInfo
	{
		static public Hashtable KnownKeywords;
		static public Hashtable StropableKeywords;

		// Set to all keywords
		static KeywordInfo()
		{
			ResetKeywords(true);
		}

		/// <summary>
		/// With supportReserved true, both tables hold all sixteen entries. With false,
		/// StropableKeywords still holds all sixteen, but KnownKeywords is rebuilt with only the
		/// four punctuation entries.
		/// </summary>
		static public void ResetKeywords(bool supportReserved)
		{
			KnownKeywords = new Hashtable();
			SetFixedKeywords();
			if (supportReserved)
			{
				SetStropableKeywords();
				StropableKeywords = (Hashtable)KnownKeywords.Clone();
			}
			else
			{
				SetStropableKeywords();
				StropableKeywords = (Hashtable)KnownKeywords.Clone();
				KnownKeywords = new Hashtable();
				SetFixedKeywords();
			}
		}

		static private void SetFixedKeywords()
		{
			KnownKeywords[":"] = "KEYWORD";
			KnownKeywords["."] = "KEYWORD";
			KnownKeywords[";"] = "SEPARATOR";
			KnownKeywords[","] = "SEPARATOR";
		}
		static private void SetStropableKeywords()
		{
			KnownKeywords["atEnd"] = "DECLARATION";
			KnownKeywords["catch"] = "KEYWORD";
			KnownKeywords["ccallWithEH"] = "KEYWORD";
			KnownKeywords["contArg"] = "KEYWORD";
			KnownKeywords["def"] = "DECLARATION";
			KnownKeywords["exceptionHandler"] = "KEYWORD";
			KnownKeywords["externalModule"] = "DECLARATION";
			KnownKeywords["include"] = "DECLARATION";
			KnownKeywords["nil"] = "KEYWORD";
			KnownKeywords["op"] = "KEYWORD";
			KnownKeywords["throw"] = "KEYWORD";
			KnownKeywords["self"] = "KEYWORD";
		}
	}
}
