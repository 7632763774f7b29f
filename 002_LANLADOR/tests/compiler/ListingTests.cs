// Job A5: the listings, the compiler's own reports and its exit code.
public class ListingTests
{
    const string Program = "def add(a, b): a + b;\n" +
        "def h(x): catch k: add{'(x, 2), '{e}: k'{0}};\n" +
        "print(string(add(1, 2))); h(3)";

    static string Listing(string options, string program = Program) =>
        Lanlador.Compile(Lanlador.Folder(program), $"/q {options} p.lanlador").Out;

    [Fact]
    public void SourceListingsHoldEveryItemOfASequence()
    {
        Assert.Contains("(print{'(string{'(add{'(1,2),'exceptionHandler}),'exceptionHandler}),'exceptionHandler};h{'(3),'exceptionHandler})",
            Listing("/ah=?"));
        var low = Listing("/al=?");
        Assert.Contains("'def 0return : 'contArg.0return", low);
        Assert.Contains("'ccallWithEH {", low);
        Assert.DoesNotContain("$+${", low);
    }

    [Fact]
    public void XmlHoldsTheArgumentsAndTheHandlersExpression()
    {
        var xml = Listing("/use- /rw- /x=?", "def f(a, b): a; f{'(1, 2), ('{e}: e).'exceptionHandler}");
        Assert.Contains("<SynFunction argnames=\"a b\" name=\"f\">\n", xml);
        Assert.Matches(@"<SynExceptionHandler>\s*<SynCont", xml);
    }

    [Fact]
    public void LexicalAndFlattenedListings()
    {
        var lex = Listing("/use- /lex=?", "def x: 'y';");
        Assert.Contains("KEYWORD=\"def\"@file \"p.lanlador\":1", lex);
        Assert.Contains("NAME=\"y\"", lex);
        var flat = Listing("/flat=?");
        Assert.Contains("T1: program", flat);
        Assert.Contains("# the end", flat);
    }

    [Fact]
    public void ACatchGetsAReturnAtItsEndAndStillRuns()
    {
        var dir = Lanlador.Folder("print(typeName(catch k: print(\"in the catch\")))");
        var r = Lanlador.RunCs(dir, "/s=R p.lanlador");
        Assert.Equal("in the catch\nframe:F", r.Out[..20]);
        Assert.Equal(0, r.Code);
        Assert.Equal(1, Lanlador.RunCs(dir).Code);
    }

    [Fact]
    public void CompilerReportsHelpAndExitCode()
    {
        var dir = Lanlador.Folder("1 +");
        var r = Lanlador.Compile(dir, "/cmd /w /cs=? p.lanlador");
        Assert.Contains("LANLADOR Compiler, release a009", r.Out);
        Assert.Contains("  /cs=?", r.Out);
        Assert.Contains("OK (15)", r.Out);
        Assert.Contains("C# output file: standard output", r.Out);
        Assert.Contains("namespace p {", r.Out);
        Assert.Equal(1, r.Code);
        var help = Lanlador.Compile(dir, "/help");
        Assert.Contains("/use- don't read in builtin definitions", help.Out);
        Assert.Equal(0, help.Code);
        Assert.Equal(0, Lanlador.Compile(Lanlador.Folder("1"), "/q /cs p.lanlador").Code);
        var unterminated = Lanlador.Compile(Lanlador.Folder("print(\"x\");\n\"end"), "/q /cs p.lanlador");
        Assert.Contains("Missing \" at end of string/name", unterminated.Out);
        Assert.Equal(1, unterminated.Code);
        Assert.Contains("Misformed definition: NUMBER=5", Lanlador.Compile(Lanlador.Folder("def x 5"), "/q /cs p.lanlador").Out);
    }
}
