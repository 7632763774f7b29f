// Job A3 and A6: the emitted C#, built with the runtime, and the options that shape it.
public class CsTests
{
    const string Program = "def n = 2; def f(k): k * 10; n.set(f(n.get())); print(string(n.get())); \"done\"";

    [Fact]
    public void AStringResultIsPrintedAndAnIntegerIsTheExitCode()
    {
        var r = Lanlador.RunCs(Lanlador.Folder(Program));
        Assert.Equal("20\ndone\n", r.Out);
        Assert.Equal(0, r.Code);
        Assert.Equal(20, Lanlador.RunCs(Lanlador.Folder("def n = 2; n.set(20); n.get()")).Code);
    }

    [Fact]
    public void AnUncaughtExceptionIsReportedWithItsCallHistoryAndExitsWithOne()
    {
        var r = Lanlador.RunCs(Lanlador.Folder("def f(x): x / 0; f(1)"), "/s=Z p.lanlador");
        Assert.Equal(1, r.Code);
        Assert.Contains("Unhandled exception detected in main program", r.Out);
        Assert.Contains("DivideByZeroException", r.Out);
        Assert.Contains("Function/Operator Call History:", r.Out);
    }

    [Theory]
    [InlineData("/d", "DONE = (String) \"done\"")]
    [InlineData("/e", "F")]
    [InlineData("/tr", ">> ")]
    public void RunFlagsShowWhatTheProgramDoes(string flag, string shown)
    {
        var r = Lanlador.RunCs(Lanlador.Folder("print({def a: 1}); \"done\""), "/tr p.lanlador", flag);
        Assert.Contains(shown, r.Out);
        Assert.Equal(flag == "/e", System.Text.RegularExpressions.Regex.IsMatch(r.Out, @"^F\d+\.C", System.Text.RegularExpressions.RegexOptions.Multiline));
    }

    [Fact]
    public void UnwindAndNoFinalizeFlagsChangeTheCrashReport()
    {
        var dir = Lanlador.Folder("def div(a, b): a / b; catch k: div{'(1, 0), '{e}: k'{\"handled\"}}");
        Assert.Equal("handled\n", Lanlador.RunCs(dir).Out);
        var r = Lanlador.RunCs(dir, runArgs: "/f /d /u=1");
        Assert.Equal(1, r.Code);
        Assert.Contains("more parents ...", r.Out);
    }

    [Theory]
    [InlineData("/e=D")]
    [InlineData("/e=I")]
    [InlineData("/e=K")]
    [InlineData("/e=N")]
    [InlineData("/e=KN")]
    [InlineData("/s=A")]
    [InlineData("/s=C")]
    [InlineData("/s=O")]
    [InlineData("/s=Z")]
    [InlineData("/k=N /k=M")]
    public void EmitAndParseOptionsKeepTheResult(string options)
    {
        Assert.Equal("20\ndone\n", Lanlador.RunCs(Lanlador.Folder(Program), options + " p.lanlador").Out);
    }

    [Fact]
    public void PreamblePostNamespaceAndTraceLimitShapeTheOutput()
    {
        var dir = Lanlador.Folder(Program, ("pre.txt", "// the preamble"), ("post.txt", "class Added {}"));
        var r = Lanlador.RunCs(dir, "/pre=pre.txt /post=post.txt /n=Mine /tr=4 p.lanlador", "/tr");
        var cs = File.ReadAllText(Path.Combine(dir, "p.cs"));
        Assert.Contains("// the preamble\nnamespace Mine {", cs);
        Assert.EndsWith("class Added {}", cs.TrimEnd());
        Assert.Contains(">> 4 ", r.Out);
        Assert.Contains(">> Blew the maximum trace count!", r.Out);
    }

    [Fact]
    public void LexicalOptionsChangeWhatIsAKeywordAndHowTracesNameFiles()
    {
        var dir = Lanlador.Folder("'def x: 5; x");
        Directory.CreateDirectory(Path.Combine(dir, "sub"));
        File.Move(Path.Combine(dir, "p.lanlador"), Path.Combine(dir, "sub", "p.lanlador"));
        Assert.Equal(5, Lanlador.RunCs(dir, "/k=K sub/p.lanlador").Code);
        File.WriteAllText(Path.Combine(dir, "sub", "q.lanlador"), "def x: 5; x");
        Assert.Equal(1, Lanlador.Compile(dir, "/q /k=K /cs sub/q.lanlador").Code);
        var traced = Lanlador.RunCs(dir, "/k=S /tr sub/p.lanlador", "/tr");
        Assert.Contains("@p.lanlador:1", traced.Out);
        Assert.DoesNotContain("p.lanlador\"", traced.Out);
    }
}
