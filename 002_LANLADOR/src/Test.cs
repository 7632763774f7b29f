using System;
using System.IO;
using System.Collections;

using PatternMatching;
using CommandLine;
using Lexemes;
using Lexer;
using Parser;
using Syntax;
using Where;
using Rewriter;
using Annotater;
using Flattener;
using IOManager;
using EmitCs;
using EmitIl;

class  Test
{
static bool verboseOutputInfo;
static string defaultPath;

public static void DisplayHelp()
{
	Console.WriteLine("/a=filename read further arguments from the file,");
	Console.WriteLine("     one option per line");
	Console.WriteLine("/a- don't read further arguments from \"lanlador.config\"");
	Console.WriteLine("  (default is to read from \"lanlador.config\")");
	Console.WriteLine("/ah[=filename] write out program in LANLADOR (high-level)");
	Console.WriteLine("/al[=filename] write out program in LANLADOR (low-level)");
	Console.WriteLine("/cmd display command line parsing");
	Console.WriteLine("/cs[=filename] emit C# approximation of output ");
	Console.WriteLine("/e=[DFIKNT] set C# output options");
	Console.WriteLine("     D  emit extra debugging code");
	Console.WriteLine("     F  display continuation generation progress");
	Console.WriteLine("     I  in-line field access");
	Console.WriteLine("     K  cache all outer frames");
	Console.WriteLine("     N  include \"not reached\" code in output");
	Console.WriteLine("     T  display code generator progress");
        Console.WriteLine("/e=[BFIKNV] set CIL output options");
	Console.WriteLine("     B  force trampolining");
	Console.WriteLine("     F  display continuation generation progress");
	Console.WriteLine("     I  in-line field access");
	Console.WriteLine("     K  cache all outer frames");
	Console.WriteLine("     N  include \"not reached\" code in output");
	Console.WriteLine("     V  include informative comments in code");
	Console.WriteLine("/exe[=filename] emit CLR assembly (doesn't work)");
	Console.WriteLine("/flat[=filename] write flattened program");
	Console.WriteLine("/help or /h or /? display help");
	Console.WriteLine("/i=path set include file prefix");
	Console.WriteLine("/il[=filename] emit CIL rendition of output");
	Console.WriteLine("/ilt=filename read in CIL template from filename");
	Console.WriteLine("  (default is to use template \"afliltemplate.txt\")");
	Console.WriteLine("/k=[KMNSTVX] set lexical analyzer options");
	Console.WriteLine("     K  require stropping of word-form keywords");
	Console.WriteLine("     M  use CR+LF for line end");
	Console.WriteLine("     N  copy line-ends as-is");
	Console.WriteLine("     S  use short input file names in tracing");
	Console.WriteLine("     T  enable template mode");
	Console.WriteLine("     V  display lexical analyzer progress");
	Console.WriteLine("     X  don't recognize XML-style strings");
	Console.WriteLine("/msb=N set .maxstack base size (3)");
	Console.WriteLine("/ms=N set minimal .maxstack size (5)");
	Console.WriteLine("/n=name set emitted program namespace (\"Lanlador\")");
	Console.WriteLine("/p=path use path to prefix default inputs");
	Console.WriteLine("/post=filename read in C# post-source from filename");
	Console.WriteLine("/pre=filename read in C# preamble from filename");
	Console.WriteLine("/q shut up!");
	Console.WriteLine("/rw- omit rewriting higher-level forms into lower");
	Console.WriteLine("/s=[ACORUV] set syntax parsing options");
	Console.WriteLine("     A  add \"returnFrom\" to functions");
	Console.WriteLine("     C  create catch form of function calls");
	Console.WriteLine("     O  use curried form for operator args");
	Console.WriteLine("     R  add a return to end of each catch");
	Console.WriteLine("     U  put ccall in frame rather than vice-versa");
	Console.WriteLine("     V  verbose display of operator names");
	Console.WriteLine("     Z  maintain call stack");
	Console.WriteLine("/tr[=traceLimitCount] emit tracing code");
	Console.WriteLine("/use=filename read in builtin definitions from file");
	Console.WriteLine("/use- don't read in builtin definitions");
	Console.WriteLine("  (default is to read from \"afldefs2.lanlador\")");
	Console.WriteLine("/w watch the progress of the compiler in detail");
	Console.WriteLine("/x[=filename] write out program in XML form");
	Console.WriteLine("(\"?\" as an output file uses standard output)");
	Console.WriteLine("filename source program file (one or more)");
	Console.WriteLine("-  (dash) all following items are input file names");
	Console.WriteLine("/a /e /i /k /s may be specified more than once.");
}

static string release = "a009";
static string today = "22 October 2005";

public static int Main(string[] args)
{
    var commandLine = new CommandLineInfo(args);
    verboseOutputInfo = commandLine.IsYes("cmd", false);
    ArrayList argumentFiles = new ArrayList();
    MatchingInput aArg = new MatchingInput(commandLine["a"]);
    bool configFile = true;

    while(true) {
        if(aArg ^ Pattern.Is(";")[1]) {}
        if(!(aArg ^ Pattern.NoneOf(";")[1].Save("name"))) break;
        if(aArg["name"] == "-") {
            configFile = false;
        } else {
            if(aArg["name"] == "lanlador.config") configFile = false;
            argumentFiles.Add(aArg["name"]);
        }
    }

    // process default configuration options here

    if(configFile) try {
        commandLine.MergeIn(new CommandLineInfo((new FileInfo("lanlador.config")).OpenText()));
        if(verboseOutputInfo)
        Console.WriteLine("# Used config file \"lanlador.config\"");
    } catch(FileNotFoundException) {
        if(verboseOutputInfo)
        Console.WriteLine("# No config file \"lanlador.config\"");
    }

    foreach (string aItem in argumentFiles) try {

       commandLine.MergeIn(new CommandLineInfo((new FileInfo(aItem)).OpenText()));

        if(verboseOutputInfo)
        Console.WriteLine("# Used config file \"{0}\"", aItem);

    } catch(FileNotFoundException) {

        Console.WriteLine("Can't find config file \"{0}\"", aItem);

    }

    bool quiet = commandLine.IsYes("q", false);

    if(!quiet)
    Console.WriteLine("LANLADOR Compiler, release {0}, {1}, copyright (c) Alex Morgan",
        release, today);

    Pattern aName		= (Pattern.NoneOf("")).Not();

    // directory prefix: everything up to the right-most ':' or '/' or '\'
    Pattern aDirectory = (Pattern.NoneOf(":/\\")[0] & Pattern.AnyOf(":/\\"))[0];

    // file name up to its last '.'
    Pattern aFileTail	= ((Pattern.AnyOf("+-?")[0, 1] & aName).Not()
                & Pattern.Is(".")[0] & Pattern.NoneOf(".")[1] &
                (Pattern.Is(".") & Pattern.NoneOf(".")[0] & Pattern.Is(".").Test())[0]).Save("base");

    verboseOutputInfo = commandLine.IsYes("cmd", false);
    if(verboseOutputInfo) commandLine.Display();

    bool watch = commandLine.IsYes("w", false);
    if(watch) Console.WriteLine("OK (0)");

    LanladorIO.DefaultOutputName = "afltemp";
    LanladorIO.UsedOutputName = "afltemp";
    defaultPath = "";


    if(commandLine.IsYes("?", false)
        || commandLine.IsYes("h", false)
        || commandLine.IsYes("help", false)) {

        DisplayHelp();

        if(commandLine.TrailingValues == null
            && commandLine.UnnamedValues.Length == 0) return 0;
    }


    if(commandLine.IsYes("p", false)) defaultPath = commandLine["p"];


    if(watch) Console.WriteLine("OK (1)");
    if(verboseOutputInfo) {
        if(commandLine.UnnamedValues.Length == 0
            && commandLine.TrailingValues == null)
            Console.WriteLine("No LANLADOR input files: using standard input");

        if(defaultPath != "")
            Console.WriteLine("Default file input path = \"{0}\"", defaultPath);
    }

    if(watch) Console.WriteLine("OK (2)");
    LexicalAnalyzer aLexer = new LexicalAnalyzer(commandLine["k"], commandLine["i"]);
    if(watch) Console.WriteLine("OK (3a)");

    LexGroup defsLexemes = null;

    if(commandLine.IsYes("use", true)) {
        string defsIn = commandLine["use"];
        if(defsIn == "+" || defsIn == "") defsIn = defaultPath + "afldefs2.lanlador";
        if(verboseOutputInfo) Console.WriteLine("Context input: file \"{0}\"", defsIn);
        TextReader aDefsSourceInput = LanladorIO.OpenForInput(defsIn);

        if(aDefsSourceInput != null) {

            defsLexemes = aLexer.Parse(aDefsSourceInput, 
                    "file \"" + defsIn + "\"", false).MakeIntoGroup();

        }

    }

    if(watch) Console.WriteLine("OK (3b)");
    LexicalToken lexemes = null;


    if(commandLine.UnnamedValues.Length > 0
        || commandLine.TrailingValues != null) {
        int numberOfInputs = commandLine.UnnamedValues.Length;
        if(commandLine.TrailingValues != null)
            numberOfInputs += commandLine.TrailingValues.Length;

        string[] inputs = new string[numberOfInputs];

        commandLine.UnnamedValues.CopyTo(inputs, 0);

        if(commandLine.TrailingValues != null)
            commandLine.TrailingValues.CopyTo(inputs, commandLine.UnnamedValues.Length);

        if(numberOfInputs > 0) {
            var firstInput = new MatchingInput(inputs[0]);

            // the first input's base name is the default output name
            if(firstInput ^ aDirectory & aFileTail)
                LanladorIO.DefaultOutputName = firstInput["base"];
        }

        if(commandLine.IsYes("cmd", false))
            Console.WriteLine("Default output name = \"{0}\"", LanladorIO.DefaultOutputName);

        foreach (string aInput in inputs) {

            if(verboseOutputInfo)
            Console.WriteLine("INPUT: file \"{0}\"", aInput);

            TextReader aSourceInput = LanladorIO.OpenForInput(aInput);

            if(aSourceInput != null) {

                LexicalToken aSource = aLexer.Parse(aSourceInput,
                    "file \"" + aInput + "\"", true);

                if(lexemes == null)
                    lexemes = aSource;
                else {
                    lexemes = lexemes.MakeIntoGroup().Join(aSource);
                }
            }
        }
    } else {
        if(verboseOutputInfo)
        Console.WriteLine("INPUT: standard input");

        TextReader aSourceInput
            = new StreamReader(Console.OpenStandardInput());

        lexemes = aLexer.Parse(aSourceInput,
            "standard input", true);
    }

    if(defsLexemes != null) {
        if(lexemes != null) defsLexemes.Embed(lexemes);
        lexemes = defsLexemes;
    } else if(lexemes == null) {
        TextReader aSourceInput = new StringReader("");

        lexemes = aLexer.Parse(aSourceInput,
            "no input", true).MakeIntoGroup();
    }

    if(watch) Console.WriteLine("OK (4a)");

    if(commandLine.IsYes("lex", false)) {
        TextWriter lexOut = LanladorIO.MakeOutput(commandLine["lex"],
            "_lex.txt", "Lexical", quiet);
        lexOut.WriteLine("# LANLADOR source lexical display:");
        lexemes.Display(0, lexOut);
        lexOut.Close();
    }

    if(watch) Console.WriteLine("OK (5)");

    SynExpr parsedProgram = ParserInfo.Parse(lexemes,
        commandLine["s"] + commandLine["rw"]);

    if(commandLine.IsYes("ah", false)) {
        TextWriter sourceOut = LanladorIO.MakeOutput(commandLine["ah"],
            "_clean.lanlador", "LANLADOR", quiet);

        sourceOut.WriteLine("# {0}:", LanladorIO.UsedOutputName);
        SyntacticToken.PrettyPrint(sourceOut, parsedProgram);
        sourceOut.Close();
    }

    if(watch) Console.WriteLine("OK (6a)");

    if(commandLine.IsYes("rw", true))
        parsedProgram = RewriterInfo.Parse(parsedProgram, commandLine["s"] + commandLine["rw"]);

    if(watch) Console.WriteLine("OK (6b)");

    AnnotaterInfo.Annotatize(parsedProgram);

    if(watch) Console.WriteLine("OK (7)");

    if(commandLine.IsYes("al", false)) {
        TextWriter sourceOut = LanladorIO.MakeOutput(commandLine["al"],
            "_raw.lanlador", "LANLADOR", quiet);
        sourceOut.WriteLine("# {0}:", LanladorIO.UsedOutputName);
        SyntacticToken.PrettyPrint(sourceOut, parsedProgram);
        sourceOut.Close();
    }

    if(watch) Console.WriteLine("OK (8)");

    if(commandLine.IsYes("x", false)) {
        TextWriter xmlOut = LanladorIO.MakeOutput(commandLine["x"],
            ".xml", "Syntax XML", quiet);
        xmlOut.WriteLine("<!-- {0} -->", LanladorIO.UsedOutputName);
        parsedProgram.RenderXML(xmlOut, 0);
        xmlOut.Close();
    }

    if(watch) Console.WriteLine("OK (9)");

    if(watch) Console.WriteLine("OK (10)");

    if(watch) Console.WriteLine("OK (11)");

    FlatProgram flat = new FlatProgram(parsedProgram, commandLine["e"]);

    if(commandLine.IsYes("flat", false)) {
        TextWriter flatOut = LanladorIO.MakeOutput(commandLine["flat"],
            "_flat.txt", "Flattened", quiet);
        flatOut.WriteLine("# {0}:", LanladorIO.UsedOutputName);
        flat.PrettyPrint(flatOut);
        flatOut.WriteLine("# the end");
        flatOut.Close();
    }

    if(watch) Console.WriteLine("OK (12)");

    string ns = null;

    if(commandLine.IsYes("n", false))
        ns = commandLine["n"];
    else if(commandLine.IsYes("il", false)) {
        MatchingInput emitInput	= new MatchingInput(commandLine["il"]);
        // the output's base name is the default namespace
        if(emitInput ^ aDirectory & aFileTail)
            ns = emitInput["base"];
    }

    if(ns == null && commandLine.IsYes("cs", false)) {
        MatchingInput csInput = new MatchingInput(commandLine["cs"]);
        // the output's base name is the default namespace
        if(csInput ^ aDirectory & aFileTail)
            ns = csInput["base"];
    }

    if(ns == null) ns = LanladorIO.DefaultOutputName;
    int traceLimit = -1;
    if(commandLine.IsYes("tr", false)) {
        try {
            traceLimit = Convert.ToInt32(commandLine["tr"]);
        } catch(FormatException) {
            traceLimit = int.MaxValue;
        }
    }

    if(commandLine.IsYes("cs", false)) {
        // Now emit the low-level source code in C#
        string preamble = "";
        // set from command line... it's a file to include at top of prog

        // READ IN THE PRE FILE

        if(commandLine.IsYes("pre", false)) {
            if(verboseOutputInfo)
                Console.WriteLine("C# PREAMBLE INPUT: file \"{0}\"", commandLine["pre"]);
            preamble = LanladorIO.ReadTextFile(commandLine["pre"]);
        }

        TextWriter csOut = LanladorIO.MakeOutput(commandLine["cs"],
            ".cs", "C#", quiet);

        CsEmitter csEmitter = new CsEmitter(ns,
            LanladorIO.UsedOutputName,
            flat.ProgramObjects, preamble, commandLine["e"],
            traceLimit);

        // after CsEmitter has been filled out, then it can be
        // post-processed. Below is a post-emitted file for adding
        // code -- mostly debugging aids (so far) -- to the end.

        if(commandLine.IsYes("post", false)) {
            if(verboseOutputInfo)
                Console.WriteLine("C# POSTAMBLE INPUT: file \"{0}\"", commandLine["post"]);
            csEmitter.SourceText += "\n" + LanladorIO.ReadTextFile(commandLine["post"]);
        }

        csOut.Write(csEmitter.SourceText);
        csOut.Close();
    }

    if(watch) Console.WriteLine("OK (13)");

    if(commandLine.IsYes("il", false)) {
        // Now emit the low-level source code in CIL
        string cilTemplate = "";
        // set from command line... the template the CIL is filled into

        // READ IN THE CIL TEMPLATE FILE

        if(commandLine.IsYes("ilt", true)) {
            string cilFile = commandLine["ilt"];
            if(cilFile == "+" || cilFile == "")
                cilFile = defaultPath + "afliltemplate.txt";
            if(verboseOutputInfo)
                Console.WriteLine("CIL TEMPLATE INPUT: file \"{0}\"", cilFile);
            cilTemplate = LanladorIO.ReadTextFile(cilFile);
        }

        int maxStackBase = 3, maxStackMin = 5;
        if(commandLine["msb"] ^ Pattern.AnyOf("0123456789")[1]
                & Pattern.Pos(-1))
            maxStackBase = Convert.ToInt32(commandLine["msb"]);
        if(commandLine["ms"] ^ Pattern.AnyOf("0123456789")[1]
                & Pattern.Pos(-1))
            maxStackMin = Convert.ToInt32(commandLine["ms"]);

        TextWriter ilOut = LanladorIO.MakeOutput(commandLine["il"],
            ".il", "CIL assembler", quiet);

        CilEmitter cilEmitter = new CilEmitter(ns,
            LanladorIO.UsedOutputName,
            flat.ProgramObjects, cilTemplate, commandLine["e"],
            traceLimit, maxStackBase, maxStackMin);

        ilOut.Write(cilEmitter.SourceText);
        ilOut.Close();
    }

    if(watch) Console.WriteLine("OK (14)");

    // ****************************

    if(commandLine.IsYes("exe", false)) {
    }

    if(watch) Console.WriteLine("OK (15)");

    // ****************************

    return Location.ErrorCount > 0 ? 1 : 0;
}

}
