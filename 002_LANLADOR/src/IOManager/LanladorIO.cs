/*
 * Chooses output file names and opens text streams for reading and writing. MakeOutput sends the
 * destination "?" to standard output and otherwise names a file through MakeOutputFileName. Both
 * record the chosen name in the shared static UsedOutputName, which holds the name from the latest
 * call. The two readers differ on a missing file: OpenForInput returns null, ReadTextFile returns
 * an empty string, and both print a message.
 */
using System;
using System.IO;


using PatternMatching;

namespace IOManager
{
  class LanladorIO
  {
    public static string DefaultOutputName = "userprogram";
    public static string UsedOutputName = "userprogram";

    /// <summary>
    /// An empty destination or a lone "+", "-" or "?" gives DefaultOutputName plus suffix, and a
    /// destination containing a dot is used unchanged. Any other destination gets the suffix
    /// appended, e.g. "prog" with ".il" gives "prog.il".
    /// </summary>
    public static string MakeOutputFileName(string destination, string suffix)
    {
      MatchingInput mi = new MatchingInput(destination);
      if (mi^Pattern.AnyOf("+-?")[0,1]&Pattern.Pos(-1))
      {
        UsedOutputName = DefaultOutputName + suffix;
      }
      else if (mi^Pattern.NoneOf(".")[0]&Pattern.Is("."))
      {
        UsedOutputName = destination;
      }
      else
      {
        UsedOutputName = destination + suffix;
      }
      return UsedOutputName;
    }

    public static TextWriter MakeOutput(string destination, string suffix,
      string category, bool quiet)
    {
      if (destination == "?")
      {
        if (!quiet)
        {
          Console.WriteLine("{0} output file: standard output", category);
        }
        UsedOutputName = DefaultOutputName + suffix;
        return new StreamWriter(Console.OpenStandardOutput());
      }
      string filename = MakeOutputFileName(destination, suffix);
      if (!quiet)
      {
        Console.WriteLine("{0} output: \"{1}\"", category, filename);
      }
      FileInfo fi = new FileInfo(filename);
      return fi.CreateText();
    }

    public static TextReader OpenForInput(string fileName)
    {
      TextReader result = null;
      try
      {
        FileInfo fi = new FileInfo(fileName);
        result = fi.OpenText();
      }
      catch (FileNotFoundException)
      {
        Console.WriteLine("Can't find file \"{0}\"", fileName);
      }
      return result;
    }

    public static string ReadTextFile(string fileName)
    {
      string result = "";
      try
      {
        using (StreamReader reader = (new FileInfo(fileName)).OpenText())
          result = reader.ReadToEnd();
      }
      catch (FileNotFoundException)
      {
        Console.WriteLine("Can't find file \"{0}\"", fileName);
      }
      return result;
    }
  }
}
