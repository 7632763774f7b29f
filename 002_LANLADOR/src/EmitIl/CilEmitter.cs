/*
 * Generates CIL assembler source as text by expanding named templates that are loaded from a
 * template string. The constructor does all the work: it parses options, fills argText, emits
 * module and assembly declarations, then walks the flattened fragments, sending programs and
 * continuations through EmitCont and frames through EmitFrame, both of which feed EmitContFrags.
 * Each step sets argText entries and then calls EmitTemplate, which substitutes $-escapes and can
 * recurse into EmitArg, EmitNumber or cast templates. LoadTemplates must run before any
 * EmitTemplate call, since templateFragments is null until then. Output accumulates in CurrentText
 * and is copied to SourceText at the end.
 */
using System;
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
namespace EmitIl {

/// <summary>
/// Once the constructor returns, SourceText holds the finished CIL text; every other field is
/// scratch state used while emitting.
/// </summary>
public class CilEmitter {

public string SourceText;

/// <summary>
/// Maps each template name to its body text; LoadTemplates fills it and EmitTemplate reads it.
/// </summary>
private Hashtable templateFragments;
/// <summary>
/// Holds the values substituted for $(name) escapes; each emitter step overwrites entries, so a
/// template sees whatever was set last.
/// </summary>
private Hashtable argText;
/// <summary>
/// Type the emitter assumes is on top of the evaluation stack; a $[-&gt;type] escape emits a cast
/// only when the requested type differs, so repeated casts to the same type are skipped.
/// </summary>
private string stackTopType;
/// <summary>
/// True when maxTr is zero or more; this switches on the trace* templates.
/// </summary>
private bool EmitTracing;
/// <summary>
/// TraceFrame and TraceCont hold the trace labels of the enclosing frame and continuation, prefixed
/// with " ~" and " "; they are saved and restored around nested frames and continuations.
/// </summary>
private string TraceFrame;
private string TraceCont;

/// <summary>
/// Source location of the current fragment and the last location written; EmitContFrags compares
/// against PreviousWhere so that a location is emitted only when it changes.
/// </summary>
private string ThisWhere;
private string PreviousWhere;

// used for Emit*() methods, particular EmitFoo
private TextWriter CurrentText;

/// <summary>
/// Option flags keyed by character: 'k' selects indexed and inherited parent frames, 'v' enables
/// per-step comments, 'i' picks the *il template variants and 'b' the trampoline call sequence.
/// </summary>
private Hashtable CodeEmittingOptions;

public CilEmitter (string n, string fn, FlatObject[] fragments,
                   string templates, string options, int maxTr,
                   int maxstack_base, int maxstack_min)
{
CodeEmittingOptions = CommandLineInfo.ParseOptions (options);

// Everything emitted goes into this in-memory writer until SourceText is taken at the end.
CurrentText = new StringWriter ();
argText = new Hashtable ();
argText ["modulename"] = n;
argText ["filename"] = fn;
argText["basemaxstack"] = maxstack_min.ToString ();
argText["maxtrace"] = maxTr.ToString ();
stackTopType = "object";
EmitTracing = maxTr >= 0;
TraceFrame = "";
TraceCont = "";
ThisWhere = "at-the-start";
PreviousWhere = ThisWhere;

// Templates must be loaded before the first EmitTemplate call, and EmitNote on the next line
// already uses the comment template.
LoadTemplates (templates);
EmitNote (fn);

foreach (string m in FlatBase.UsedModules.Keys) {
    argText ["name"] = m;
    EmitTemplate ("moduledecl");
    }

// A runtime module is declared in every case: if neither aflruntime nor aflruntimend was recorded
// as used, aflruntime is added here.
if (!FlatBase.UsedModules.ContainsKey ("aflruntime.netmodule")
    && !FlatBase.UsedModules.ContainsKey ("aflruntimend.netmodule")) {
    argText ["name"] = "aflruntime.netmodule";
    EmitTemplate ("moduledecl");
    }

EmitTemplate ("mscorlibdecl");

// Each used assembly passes its name and its recorded property text to the assemblydecl template.
foreach (string a in FlatBase.UsedAssemblies.Keys) {
    argText ["name"] = a;
    argText ["properties"] = FlatBase.UsedAssemblies [a];
    EmitTemplate ("assemblydecl");
    }
EmitTemplate ("start");

foreach (FlatObject frag in fragments) {
    // Records the fragment's location as ThisWhere and exposes its escaped form to the templates.
    argText["where"] = (ThisWhere = frag.Where.ToString ()).CsEscape ();
    // Stack depth is the base plus the fragment's largest built-in argument count, never below the
    // minimum; for example, base 4, count 3 and minimum 8 gives 8, while base 6, count 3 gives 9.
    int maxstack = maxstack_base + frag.MaxBuiltInArgCount;
    if (maxstack < maxstack_min) maxstack = maxstack_min;
    argText["maxstack"] = maxstack.ToString();
    // A program emits a toplevel class and then a continuation named C plus its label, and a
    // continuation is emitted directly; anything else must be a FlatFrame, or the cast throws.
    if (frag is FlatProgram) {
	argText["classname"] = ((FlatProgram)frag).Label;
        EmitTemplate ("toplevel");
	EmitCont ("C" + ((FlatProgram)frag).Label, ((FlatProgram)frag).Frags);
	}
    else if (frag is FlatCont) {
	EmitCont (((FlatCont)frag).Label, ((FlatCont)frag).Frags);
	} else {
	EmitFrame ((FlatFrame)frag);
	}
    }

// Built-in surrogate methods are emitted after all fragments, one per entry, and only if at least
// one built-in was used.
if (FlatBase.UsedBuiltIns.Count > 0) {
    EmitTemplate ("startbifs");
    foreach (string proto in FlatBase.UsedBuiltIns.Keys)
	EmitBuiltInSurrogate
	  (proto, (string)FlatBase.UsedBuiltIns [proto]);
    EmitTemplate ("endbifs");
    }

EmitTemplate ("end");

SourceText = CurrentText.ToString ();
} // constructor

/// <summary>
/// Emits one continuation body. It sets TraceCont to the label for the duration, publishes where,
/// classname, frame and cont for the templates, and hands the actions to EmitContFrags with tail
/// calls allowed. Restoring TraceCont afterwards lets an enclosing continuation keep its own label.
/// </summary>
private void EmitCont (string label, ArrayList frags)
{
string previousTraceCont = TraceCont;
TraceCont = " " + label;

argText["where"] = ThisWhere.CsEscape ();
argText["classname"] = label;
argText["frame"] = TraceFrame;
argText["cont"] = TraceCont;
PreviousWhere = ThisWhere;

EmitContFrags (frags, true);

TraceCont = previousTraceCont;
} // EmitCont

/// <summary>
/// Emits a frame class: field declarations, optional inherited-frame fields, and an initializer
/// that sets each field. If the frame has actions, it also emits a finalize section and a separate
/// continuation class C plus the label.
/// </summary>
private void EmitFrame (FlatFrame f)
{
string previousTraceFrame = TraceFrame;
TraceFrame = " ~" + f.Label;

argText["classname"] = f.Label;
EmitTemplate ("framestart");
// Fields are numbered by position, and the initializer below uses the same order.
for (int fi = 0; fi < f.FieldNames.Length; fi++) {
    argText["index"] = fi.ToString();
    argText["name"] = f.FieldNames [fi].Name.CsNameize ();
    EmitTemplate ("defframefield");
    }

// With 'k', the frame also declares one field per inherited frame level.
if (CodeEmittingOptions.ContainsKey ('k')) {
    foreach (int level in f.InheritedFrames) {
	argText["index"] = level.ToString();
	EmitTemplate ("inheritframefield");
	}
    }

EmitTemplate ("startframeinit");
for (int fi = 0; fi < f.FieldNames.Length; fi++) {
    argText["index"] = fi.ToString();
    argText["name"] = f.FieldNames [fi].Name.CsNameize ();
    EmitTemplate ("initframefield");
    }

if (CodeEmittingOptions.ContainsKey ('k')) {
    foreach (int level in f.InheritedFrames) {
	// Level 1 has its own initfone template; a deeper level gets index N and name N-1, so level 3
	// is set up from 2.
	if (level == 1) {
	    EmitTemplate ("initfone");
	    } else {
	    argText["index"] = level.ToString();
	    argText["name"] = (level - 1).ToString();
	    EmitTemplate ("initinheritedframe");
	    }
	}
    }

// The initializer ends with the frame's own location rather than ThisWhere.
argText["where"] = f.Where.ToString ().CsEscape ();
EmitTemplate ("endframeinit");

PreviousWhere = ThisWhere;
if (f.Frags.Count > 0) EmitTemplate ("finalize");
EmitTemplate ("frameend");

// TraceFrame is restored before the continuation is emitted, so the C-label continuation traces
// with the enclosing frame's label.
TraceFrame = previousTraceFrame;

if (f.Frags.Count > 0) EmitCont ("C" + f.Label, f.Frags);
} // EmitFrame

/// <summary>
/// Emits the shortest constant load for n: 0 to 8 as ldc.i4.N, -1 as ldc.i4.m1, -128 to 127 as
/// ldc.i4.s, and other int32 values as ldc.i4. For example, 5 gives ldc.i4.5, -100 gives ldc.i4.s
/// -100 and 200 gives ldc.i4 200.
/// </summary>
private void EmitNumber (long n, bool isLong)
{
if (-2147483647L-1 <= n && n <= 2147483647L) {
    // int32 or int64
    if (0 <= n && n <= 8) {
	argText["op"] = "ldc.i4." + n;
	} else if (n == -1) {
	argText["op"] = "ldc.i4.m1";
	} else if (-128 <= n && n <= 127) {
	argText["op"] = "ldc.i4.s " + n;
	} else {
	argText["op"] = "ldc.i4 " + n;
	}
    EmitTemplate ("justanop");
    // A long that fits in 32 bits is loaded as int32 and then widened with conv.i8.
    if (isLong) {
	argText["op"] = "conv.i8";
	EmitTemplate ("justanop");
	}
    } else {
    // int64
    argText["op"] = "ldc.i8 " + n;
    // Values outside the int32 range need ldc.i8 and are reported as an error unless a long was
    // requested; the instruction is written either way.
    EmitTemplate ("justanop");
    if (!isLong) {
	Location.Error ("Number too large for a non-long value: " + n);
	}
    }
} // EmitNumber

/// <summary>
/// Copies a template to CurrentText, expanding $-escapes. $(name) inserts argText[name],
/// $(name,type) loads that value as a number, $N expands args[N] through EmitArg, $[-&gt;type]
/// casts the stack top, $[type] only records it, and $. drops the rest of the line.
/// </summary>
private void EmitTemplate (string templateName, params FlatArg[] args)
{
// A missing template is reported and replaced by a note, except for comment itself, since EmitNote
// expands comment and would recurse without end.
if (!templateFragments.ContainsKey (templateName)) {
    Location.Error ("Can't find template \"" + templateName + "\"");
    if (templateName != "comment") EmitNote ("template \"" + templateName + "\"");
    return;
    }

MatchingInput input =
  new MatchingInput ((string)templateFragments[templateName]);

while (true) {
    // Plain text up to the next $ is copied unchanged; when neither plain text nor $ matches, the
    // loop ends.
    if (input ^ Pattern.NoneOf ("$")[1]) {
	CurrentText.Write (input.AllMatched);
	} else if (input ^ Pattern.Is ("$")) {
	if (input ^ Pattern.Is ("(")) { // "$(foo, bar)"
	    if (input ^ Pattern.NoneOf (",)")[0]) { }
	    string name = input.AllMatched;
	    if (argText.ContainsKey (name)) {
		if (input ^ Pattern.Is (",")) {
		    // "$(foo, bar)"
		    if (input ^ Pattern.NoneOf (")")[0]) { }
		    try {
			// Only the exact text int64 after the comma loads a long; any other type text takes
			// the int32 path.
			EmitNumber (Convert.ToInt64 ((string)argText [name]),
				    input.AllMatched=="int64");
			}
		      catch (Exception e) {
			Location.Error
			    ("Error in template \"" + templateName
			     + "\", not an " + input.AllMatched + " number: \""
			     + (string)argText [name] + "\" (" + e.Message
			     + ")");
			CurrentText.Write (" // {0} ", input.AllMatched);
			}
		    } else {
		    CurrentText.Write ((string)argText [name]);
		    } // if count
		} else {
		// An unknown key leaves a marker comment in the output, so the failure is visible in the
		// generated text.
		Location.Error ("Error in template \"" + templateName
		  + "\": key $(" + name + ") not found");
		CurrentText.Write (" // $({0}) ", name);
		}
	    if (input ^ Pattern.Is (")")) { }
	    } else if (input ^ Pattern.AnyOf ("0123456789")) { // "$arg"
	    // The digit indexes the params array; an index past its end is reported rather than
	    // thrown.
	    int count = Convert.ToInt32 (input.AllMatched);
	    if (count < args.Length) {
		EmitArg (args [count]);
		} else {
		Location.Error ("Error in template \"" + templateName
		  + "\": argument $" + input.AllMatched + " not found");
		CurrentText.Write (" // {0} ", input.AllMatched);
		}
	    } else if (input ^ Pattern.Is ("[->")) { // "$[->type]"
	    if (input ^ Pattern.NoneOf ("]")[0]) { }
	    // A cast is emitted only when the requested type differs from stackTopType. The template
	    // is chosen by the type's prefix: LanladorRuntime., System., or otherwise the plain cast
	    // template.
	    if (stackTopType != input.AllMatched) {
		argText["type"] = input.AllMatched;
		if (input.AllMatched ^ Pattern.Is ("LanladorRuntime.")) {
		    EmitTemplate ("castwithafl");
		    } else if (input.AllMatched ^ Pattern.Is ("System.")) {
		    EmitTemplate ("castwithsystem");
		    } else {
		    EmitTemplate ("cast");
		    }
		}
	    // The stack top is updated whether or not a cast was needed.
	    stackTopType = input.AllMatched;
	    if (input ^ Pattern.Is ("]")) { }
	    } else if (input ^ Pattern.Is ("[")) { // "$[type]" [no cast]
	    if (input ^ Pattern.NoneOf ("]")[0]) { }
	    // Records the type as being on the stack without emitting any cast.
	    stackTopType = input.AllMatched;
	    if (input ^ Pattern.Is ("]")) { }
	    } else if (input ^ (Pattern.Is (".")
				& Pattern.NoneOf ("\n\r")[0]
				& Utility.EolP)) {
	    // "$." at EOL = line continuation; discard
	    } else { // "$" then a weird character
	    Location.Error ("Error in template \"" + templateName
	      + "\": invalid use of $");
	    CurrentText.Write (" // $ ");
	    } // if "$"
	} else {
	break;
	} // if input matches "$"
    } // while
} // EmitTemplate

/// <summary>
/// Writes a location-tagged comment only when option 'v' is set; argText["where"] is swapped for
/// the given location and then restored, so the caller's location survives.
/// </summary>
private void EmitComment (string text, Where.Location w)
{
if (!CodeEmittingOptions.ContainsKey ('v')) return;

object where = argText["where"];
argText["comment"] = text;
argText["where"] = w.ToString ();
EmitTemplate ("comment");
argText["where"] = where;
} // EmitComment

/// <summary>
/// Like EmitComment, but unconditional and with an empty location; it carries file names,
/// diagnostics and unsupported actions into the output.
/// </summary>
private void EmitNote (string text)
{
object where = argText["where"];
argText["comment"] = text;
argText["where"] = "";
EmitTemplate ("comment");
argText["where"] = where;
} // EmitNote

private void EmitField (string name, FlatArg arg)
{
argText["name"] = name.CsNameize ();
// Option 'i' selects the fieldil template instead of field; the argument becomes the template's
// $0.
EmitTemplate ("field" + (CodeEmittingOptions.ContainsKey ('i') ?
                           "il" :
                           ""),
               arg);
} // EmitField

private void EmitArg (FlatArg a)
{
// Snapshot of the substitution table, put back at the end so keys set while expanding this
// argument, including by nested templates, do not leak to the caller; stackTopType is not part of
// the snapshot.
Hashtable previousArgText = (Hashtable) argText.Clone ();

EmitComment ("rhs: " + a.ToString (), a.Where);

if (a is FlatThrowArg) {
    EmitTemplate ("throw");
    } else if (a is FlatExceptionHandlerArg) {
    FlatExceptionHandlerArg eh = (FlatExceptionHandlerArg) a;
    // A handler without an expression uses the default template; otherwise the expression is
    // passed as $0.
    if (eh.Expr == null) {
	EmitTemplate ("exceptionhandler");
	} else {
	EmitTemplate ("otherexceptionhandler", new FlatArg[] { eh.Expr });
	}
    } else if (a is FlatNilArg) {
    EmitTemplate ("nil");
    } else if (a is FlatFieldArg) {
    EmitField (((FlatFieldArg)a).Name, ((FlatFieldArg)a).Expr);
    } else if (a is FlatParentArg) {
    int levels = ((FlatParentArg)a).Levels;
    // Zero or fewer levels mean the current frame. With 'k', one indexed load is used; otherwise
    // self is followed by one parent step per level, so 2 levels emit self, parent, parent.
    if (levels <= 0) {
	EmitTemplate ("self");
    } else if (CodeEmittingOptions.ContainsKey ('k')) {
	argText["index"] = levels.ToString();
	EmitTemplate ("parentn");
	} else {
	EmitTemplate ("self");
	for (int i = 0; i < levels; i++) EmitTemplate ("parent");
	}
    } else if (a is FlatNumberArg) {
    FlatNumberArg fa = ((FlatNumberArg)a);
    argText["value"] = fa.IntegerValue.ToString ();
    EmitTemplate ("number");
    } else if (a is FlatStringArg) {
    FlatStringArg fa = ((FlatStringArg)a);
    argText["value"] = fa.Text.CsEscape ();
    EmitTemplate ("string");
    } else if (a is FlatFrameResultArg) {
    EmitTemplate ("frameresult");
    } else if (a is FlatBuiltInResultArg) {
    EmitTemplate ("builtinresult");
    } else if (a is FlatContArg) {
    EmitTemplate ("contarg");
    } else if (a is FlatContRefArg) {
    argText["name"] = ((FlatContRefArg)a).Label;
    EmitTemplate ("cont");
    } else if (a is FlatDoneArg) {
    EmitTemplate ("donevalue");
    } else if (a is FlatComplexResultArg) {
    EmitTemplate ("complexresult");
    } else if (a is FlatHistoryPushArg) {
    // A history push appears only as a note, and the argument itself evaluates to nil.
    EmitNote ("currentState.PushHistory (\""
              + ((FlatHistoryPushArg)a).Id.CsEscape () + "\")");
    EmitTemplate ("nil");
    } else {
    Location.Error ("Unrecognized argument type in CIL code: " + a.ToString ());
    EmitNote (a.ToString ());
    } // type of argument a

argText = previousArgText;
} // EmitArg

/// <summary>
/// Emits a continuation body between the startcatch and endcatch templates, with one block per
/// action chosen by the action's type; tracing templates are interleaved when EmitTracing is on.
/// </summary>
private void EmitContFrags (ArrayList frags, bool tailCallOK)
{
EmitTemplate ("startcatch1");
if (EmitTracing) EmitTemplate ("tracestartcatch1");
EmitTemplate ("startcatch2");
if (frags.Count > 0) {
    // The first action's location is written once here and stored as PreviousWhere, so the loop
    // does not repeat it; an empty list leaves PreviousWhere empty.
    PreviousWhere = ((FlatAction)frags [0]).Where.ToString ();
    argText["where"] = PreviousWhere.CsEscape ();
    if (EmitTracing) {
	EmitTemplate ("tracewhere");
	}
    } else {
    PreviousWhere = "";
    }
if (EmitTracing) EmitTemplate ("tracestartcatch2");

foreach (FlatAction a in frags) {
    string concat = a.Where.ToString ();
    argText["where"] = concat.CsEscape ();
    // Nested continuations skip location and trace output. For other actions, a location is
    // written only when it differs from the previous one: as a trace call when tracing, and as a
    // note otherwise.
    if (!(a is FlatCont)) {
	if (concat != PreviousWhere) {
	    if (EmitTracing) {
		EmitTemplate ("tracewhere");
		} else {
		EmitNote (concat);
		}
	    PreviousWhere = concat;
	    }
	if (EmitTracing) {
	    argText["frame"] = TraceFrame;
	    argText["cont"] = TraceCont;
	    argText["op"] = a.ToString ().CsEscape ();
	    EmitTemplate ("tracecode");
	    }
	}
    EmitComment (a.ToString (), a.Where);

    if (a is FlatSet) {
	FlatSet fa = (FlatSet) a;
	EmitComment ("lhs: " + fa.Target.ToString (), fa.Target.Where);
	// The accepted targets are a throw slot, a field of an expression (object as $0, value as $1)
	// and the frame result; any other target is reported.
	if (fa.Target is FlatThrowArg) {
	    EmitTemplate ("setthrow", fa.Source);
	    } else if (fa.Target is FlatFieldArg) {
	    FlatFieldArg ffa = (FlatFieldArg) fa.Target;
	    argText["name"] = ffa.Name.CsNameize ();
	    EmitTemplate ("setfield" + (CodeEmittingOptions.ContainsKey ('i') ?
		                          "il" :
		                          ""),
		           ffa.Expr, fa.Source);
	    } else if (fa.Target is FlatFrameResultArg) {
	    EmitTemplate ("setframeresult", fa.Source);
	    } else {
	    Location.Error ("Unrecognized LHS type in CIL code: "
		          + fa.Target.ToString ());
	    EmitNote ("LHS \"" + fa.Target.ToString () + "\", RHS \""
		    + fa.Source.ToString () + "\"");
	    }
	// After a store, tracing reports the target's new value by name.
	if (EmitTracing) {
	    argText["name"] = fa.Target.ToString ().CsEscape ();
	    EmitTemplate ("tracearg", fa.Target);
	    }
	} else if (a is FlatPopSelf) {
	// Option 'k' selects the popselfandnull template instead of popself.
	if (CodeEmittingOptions.ContainsKey ('k')) {
	    EmitTemplate ("popselfandnull");
	    } else {
	    EmitTemplate ("popself");
	    }
	} else if (a is FlatDiscard) {
	// A discard emits nothing beyond an optional comment.
	FlatDiscard fa = (FlatDiscard) a;
	EmitComment ("Discard: " + fa.Argument.ToString (), fa.Where);
	} else if (a is FlatFrame) {
	FlatFrame fa = (FlatFrame) a;
	argText["name"] = fa.Label;
	EmitTemplate ("makecomplexframe");
	} else if (a is FlatCCall) {
	FlatCCall fa = (FlatCCall) a;
	// Templates place tailcomment before a tail-call prefix; when tail calls are not allowed, it
	// turns that prefix into a // comment.
	argText["tailcomment"] = (tailCallOK ? "" : "// ");
	// Option 'b' wraps the call in trampoline templates instead of ccall, adding trampcc only when
	// tail calls are allowed.
	if (CodeEmittingOptions.ContainsKey ('b')) EmitTemplate ("trampstart");
	EmitTemplate ("ccallargs", fa.Continuation, fa.Argument,
		       fa.ExceptionHandler);
	if (CodeEmittingOptions.ContainsKey ('b')) {
	    EmitTemplate ("trampend");
	    if (tailCallOK) EmitTemplate ("trampcc");
	    } else {
	    EmitTemplate ("ccall");
	    }
	} else if (a is FlatCCallWithEH) {
	argText["tailcomment"] = (tailCallOK ? "" : "// ");
	if (CodeEmittingOptions.ContainsKey ('b')) EmitTemplate ("trampstart");
	EmitTemplate ("ccallargseh" + (CodeEmittingOptions.ContainsKey ('i') ?
	                                 "il" :
		                         ""),
		       ((FlatCCallWithEH)a).Expr);
	if (CodeEmittingOptions.ContainsKey ('b')) {
	    EmitTemplate ("trampend");
	    if (tailCallOK) EmitTemplate ("trampcc");
	    } else {
	    EmitTemplate ("ccall");
	    }
	} else if (a is FlatNotReached) {
	EmitTemplate ("notreached");
	} else if (a is FlatAddToComplex) {
	EmitTemplate ("addtocomplex", ((FlatAddToComplex)a).Expr);
	} else if (a is FlatBuiltInCall) {
	FlatBuiltInCall fa = (FlatBuiltInCall) a;
	// A built-in call is emitted only if its name is in UsedBuiltIns, which maps it to the
	// surrogate method name; otherwise nothing is written for it.
	if (FlatBase.UsedBuiltIns.ContainsKey (fa.FnName)) {
	    argText["proto"] = fa.FnName;
	    argText["name"] = FlatBase.UsedBuiltIns [fa.FnName];
	    EmitTemplate ("builtinsurrogatecall", fa.Argument);
	    if (EmitTracing) {
		argText["name"] = "BuiltInResult";
		// Tracing reports the built-in's result through a synthetic result argument at the call's
		// location.
		EmitTemplate ("tracearg", new FlatBuiltInResultArg (a.Where));
		}
	    }
	} else if (a is FlatHistoryPop) {
	EmitNote ("currentState.PopHistory ()");
	} else {
	Location.Error ("Unrecognized action type in CIL code: "
	                + a.ToString ());
	EmitNote ("Unrecognized: " + a.ToString ());
	} // type of action a
    } // foreach action

// traceendcatch is written only when tracing and option 'b' are both on.
if (EmitTracing) {
    if (CodeEmittingOptions.ContainsKey ('b')) EmitTemplate ("traceendcatch");
    }
EmitTemplate ("endcatch");
} // EmitContFrags

/// <summary>
/// Loads argument argCount of a built-in's tuple by its field name; for int32, int64, bool and char
/// it adds the outto conversion template for that type.
/// </summary>
private void EmitBuiltInArg (string argType, int argCount)
{
argText["argname"] = Utility.TupleFieldName (argCount).CsNameize ();
EmitTemplate ("builtinarg");
if (argType == "int32" || argType == "int64"
    || argType == "bool" || argType == "char") {
    // not boxable
    EmitTemplate ("outto" + argType);
    }
} // EmitBuiltInArg

/// <summary>
/// Unboxes into local localCount and loads its address with a form chosen by the index: below 4
/// getaddrvshort, below 256 getaddrshort, otherwise getaddrlong. For example, local 3 uses vshort
/// and local 200 uses short.
/// </summary>
private void EmitUnbox (string type, int localCount)
{
argText["type"] = type;
argText["local"] = localCount.ToString ();
EmitTemplate ("unbox");
if (localCount < 4) {
    EmitTemplate ("getaddrvshort");
    } else if (localCount < 256) {
    EmitTemplate ("getaddrshort");
    } else {
    EmitTemplate ("getaddrlong");
    }
} // EmitUnbox

/// <summary>
/// Emits one surrogate method that unpacks the arguments, calls the member NetPathInfo parses from
/// fnName and converts the result back; if WrongnessInfo is set, no method is produced at all.
/// </summary>
private void EmitBuiltInSurrogate (string fnName, string name)
{
NetPathInfo fi = new NetPathInfo (fnName);
if (fi.WrongnessInfo != null) return;

argText["proto"] = fnName;
argText["fnname"] = name;
EmitTemplate ("startbif");

string restype = fi.ResultType.ToString ();

argText["name"] = fi.ToString ();

// A non-virtual, non-cast member without an argument list is handled by the single builtinget
// template.
if (fi.ArgumentTypes == null && !fi.IsVirtual && !fi.IsCast) {
    EmitTemplate ("builtinget");
    } else {

    ArrayList locals = new ArrayList ();
    int nLocals = 0;
    // One local is reserved for a value-type receiver and one for each non-enum value-type
    // argument.
    if ((fi.IsVirtual || fi.IsCast) && fi.ClassType.HasValueType) {
	locals.Add ("[" + nLocals + "] " + fi.ClassType + " " + name
	              + "_local" + nLocals);
	nLocals = 1;
	}
    if (fi.ArgumentTypes != null)
	for (int i = 0; i < fi.ArgumentTypes.Length; i++)
	    if (!fi.ArgumentTypes [i].IsEnum
		    && fi.ArgumentTypes [i].HasValueType) {
		locals.Add ("[" + nLocals + "] " + fi.ArgumentTypes [i] + " "
			      + name + "_local" + nLocals);
		nLocals++;
		}
    // The locals form a single .locals init declaration split over lines; for example, two locals
    // give ".locals init ([0] T f_local0," followed by "[1] U f_local1)".
    for (int i = 0; i < locals.Count; i++) {
	argText["decl"] = (i==0 ? ".locals init (" : "") + locals [i]
		          + (i==locals.Count-1 ? ")" : ",");
	EmitTemplate ("otherlocal");
	}

    // The counters restart here: argCount numbers the tuple fields read, and nLocals counts locals
    // as they are filled.
    int argCount = 0;
    nLocals = 0;

    if (EmitTracing) EmitTemplate ("tracebuiltincallargs");

    // The receiver of a virtual call, or the value of a cast, is tuple field 1, so declared
    // arguments start at 2.
    if (fi.IsVirtual || fi.IsCast) {
	argCount = 1;
	EmitBuiltInArg (fi.ClassType.ToString (), 1);
	argText["type"] = fi.ClassType.ToString ();
	// Enums are unboxed to an integer and value types are unboxed into local 0; a non-boxable
	// reference type is cast only for virtual calls.
	if (fi.ClassType.IsEnum) {
	    // After unboxing, an integer will lie on the stack
	    EmitTemplate ("unboxenum");
	    } else if (fi.ClassType.HasValueType) {
	    EmitUnbox (fi.ClassType.ToString (), 0);
	    nLocals = 1;
	    } else { // no restrictions, so must be a reference type
	    if (!fi.ClassType.IsBoxable && fi.IsVirtual)
		EmitTemplate ("cast");
	    }
	}

    // A cast finishes with a cast to the result type, and a member with no argument list is read
    // with builtinvirtget; otherwise each argument is loaded and converted, and then the call is
    // made.
    if (fi.IsCast) {
	argText["type"] = restype;
	EmitTemplate ("cast");
	} else if (fi.ArgumentTypes == null) {
	EmitTemplate ("builtinvirtget");
	} else {
	for (int i = 0; i < fi.ArgumentTypes.Length; i++) {
	    argCount++;
	    EmitBuiltInArg (fi.ArgumentTypes [i].ToString (), argCount);
	    argText["type"] = fi.ArgumentTypes [i].ToString ();
	    if (fi.ArgumentTypes [i].IsEnum) {
		// After unboxing, an integer will lie on the stack
		EmitTemplate ("unboxenum");
		} else if (fi.ArgumentTypes [i].HasValueType) {
		argText["type"] = fi.ArgumentTypes [i].ToString ();
		EmitTemplate ("unbox");
		nLocals++;
		} else if (!fi.ArgumentTypes [i].IsBoxable) {
		EmitTemplate ("cast");
		}
	    }
	// A constructor yields an object of the class type, so restype is replaced for the result
	// conversion below.
	if (fi.IsNew) {
	    EmitTemplate ("builtinnewobj");
	    restype = fi.ClassType.ToString ();
	    } else if (!fi.IsVirtual) {
	    EmitTemplate ("builtincall");
	    } else if (fi.ClassType.HasValueType ) {
	    EmitTemplate ("builtincallvaluetype");
	    } else {
	    EmitTemplate ("builtincallvirt");
	    }
	    
	} // arguments or not

    } // if no arguments and not IsVirtual and not IsCast

// The result is returned as an object: int32, int64, bool and char go through infrom templates,
// void becomes nil, and other value types and enums are boxed; reference types are left as they
// are.
if (restype == "int32" || restype == "int64" || restype == "bool"
    || restype == "char") {
    // not boxable
    EmitTemplate ("infrom" + restype);
} else if (restype == "void") {
    EmitTemplate ("nil");
} else if (fi.ResultType.HasValueType || fi.ResultType.IsEnum) {
    argText["type"] = restype;
    EmitTemplate ("box");
    }
EmitTemplate ("endbif");
} // EmitBuiltInSurrogate

/*******************/

private void LoadTemplates (string templateText)
{
// Splits the template text into named fragments. A line of optional blanks followed by $*(name)
// opens fragment name, and later lines are appended to it until the next header; text before the
// first header is dropped because it has no name.
templateFragments = new Hashtable ();
MatchingInput templates = new MatchingInput (templateText);

string frag = "";
string fragName = null;

while (true) { // for each "fragname ( frag )"
    if (templates
	^ ((Pattern.AnyOf (" \t")[0]) & Pattern.Is ("$*("))) {
	// new fragment name
	if (fragName != null) templateFragments [fragName] = frag;
	// The fragment name is everything up to the closing parenthesis.
	if (templates ^ Pattern.NoneOf (")")[0]) {
	    fragName = templates.AllMatched;
	    }
	if (templates
	    ^ (Pattern.Is (")") & Pattern.NoneOf ("\n\r")[0]
		   & Utility.EolP)) {
	    }
	// Each header starts an empty body, and the rest of the header line after ) is discarded.
	frag = "";
	} else if (templates
		   ^ ((Pattern.AnyOf (" \t")[0])
		       & (Pattern.Is ("$") & Pattern.AnyOf ("0123456789"))
			      .Save ("n")
		       & Pattern.NoneOf ("\n\r")[0]
		       & Utility.EolP)) {
	// "$0" at EOL = discard str
	frag += templates ["n"];
	} else if (templates ^ (Pattern.Is ("$*(").Not ()
	                         & Pattern.NoneOf ("\n\r")[0]
			         & Utility.EolP)) {
	// A line containing no meta stuff
	frag += templates.AllMatched;
	} else {
	// The loop stops at the first input that matches none of the three line forms.
	break;
	}
    } // while frament

// The last fragment has no following header, so it is stored here.
if (fragName != null) templateFragments [fragName] = frag;
} // LoadTemplates

} // class CilEmitter
} // namespace
