/*
 * Declares an executable emitter whose constructor takes a module name, file name, flattened
 * fragments, options, assembly name, and trace and stack limits, but has an empty body.
 */
using System.Collections; // ArrayList, Hashtable
using System.IO; // TextWriter
using System.Text; // StringBuilder
using PatternMatching;
using Utilities;
using Where; // Location
using CommandLine;
using Flattener;
using NetPath;

/* ******************************************* */
namespace EmitExe {
public class ExeEmitter {

public ExeEmitter (string n, string fn, FlatObject[] fragments, string options,
                   string assemblyName, int maxTr, int maxstack_base,
                   int maxstack_min)
{
}

} // class ExeEmitter
} // namespace
