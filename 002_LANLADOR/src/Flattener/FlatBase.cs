/*
 * Common root holding each node's source Location, plus static tables shared by every node: the
 * options map and the modules, assemblies and built-ins that FlatObject.AddAction collects.
 */
using System.Collections;
using Utilities;
using Where;
using PatternMatching;
using NetPath;

namespace Flattener
{
using Where;
public class FlatBase
{
   public Location Where;
   protected static Hashtable FlattenerOptions;

   public static Hashtable UsedModules;
   public static Hashtable UsedAssemblies;
   public static Hashtable UsedBuiltIns;
   /// <summary>
   /// Next BIF number to hand out, equal to the count of distinct built-in names seen so far.
   /// </summary>
   public static int UsedBuiltInCount;

   public FlatBase(Location w)
   {
      Where = w;
   }

   static FlatBase()
   {
      FlattenerOptions = new Hashtable();
      UsedModules = new Hashtable();
      UsedAssemblies = new Hashtable();
      UsedBuiltIns = new Hashtable();
      UsedBuiltInCount = 0;
   }
}
}
