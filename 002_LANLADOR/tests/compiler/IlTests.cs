// Job A4: the CIL rendition, assembled with ilasm against the runtime netmodule.
public class IlTests
{
    const string Program = "def n = 2; def div(a, b): a / b; n.set(n.get() * 21); " +
        "print(string(catch k: div{'(1, 0), '{e}: k'{typeName(e)}})); print(\"čaj\"); n.get()";

    [Fact]
    public void TheIlRunsWithTheSameResultAsTheCs()
    {
        var dir = Lanlador.Folder(Program);
        var cs = Lanlador.RunCs(dir);
        var il = Lanlador.RunIl(dir);
        Assert.Equal("DivideByZeroException\nčaj\n", il.Out);
        Assert.Equal(42, il.Code);
        Assert.Equal((cs.Code, cs.Out), (il.Code, il.Out));
    }

    [Theory]
    [InlineData("/e=B")]
    [InlineData("/e=I")]
    [InlineData("/e=K")]
    [InlineData("/e=N")]
    [InlineData("/e=V")]
    [InlineData("/e=BIKNV /msb=1 /ms=8")]
    public void IlOptionsKeepTheResult(string options)
    {
        var r = Lanlador.RunIl(Lanlador.Folder(Program), options + " p.lanlador");
        Assert.Equal(("DivideByZeroException\nčaj\n", 42), (r.Out, r.Code));
    }

    [Fact]
    public void TracedIlTracesLikeTheCs()
    {
        var r = Lanlador.RunIl(Lanlador.Folder("\"traced\""), "/tr p.lanlador", "/tr");
        Assert.Contains(">>        @file \"p.lanlador\":1", r.Out);
        Assert.Contains("start cont", r.Out);
        Assert.EndsWith("traced\n", r.Out);
        // The limit compiled in holds, as in the C#.
        var limited = Lanlador.RunIl(Lanlador.Folder("\"traced\""), "/tr=4 p.lanlador", "/tr");
        Assert.Contains(">> 4 ", limited.Out);
        Assert.DoesNotContain(">> 5 ", limited.Out);
        Assert.Contains("Blew the maximum trace count!", limited.Out);
    }

    [Fact]
    public void WhereInMessagesIsTheLocationOfTheCall()
    {
        var dir = Lanlador.Folder("\"x\";\n1 / 0");
        var r = Lanlador.RunIl(dir);
        Assert.Contains("detected in main program (@file \"p.lanlador\":2)", r.Out);
        Assert.DoesNotContain("at-the-start", File.ReadAllText(Path.Combine(dir, "p.il")));
    }

    [Fact]
    public void TemplateErrorsAreReported()
    {
        var dir = Lanlador.Folder("1", ("t.txt", "$*(comment)\n// $(comment) $(nokey) $?\n$*(start)\n$5\n"));
        var r = Lanlador.Compile(dir, "/q /il /ilt=t.txt p.lanlador");
        Assert.Equal(1, r.Code);
        Assert.Contains("Can't find template \"toplevel\"", r.Out);
        Assert.Contains("key $(nokey) not found", r.Out);
        Assert.Contains("invalid use of $", r.Out);
        Assert.Contains("argument $5 not found", r.Out);
    }

    [Fact]
    public void AMissingTemplateFileIsReported()
    {
        var r = Lanlador.Compile(Lanlador.Folder("1"), "/q /il /ilt=nothere.txt p.lanlador");
        Assert.Equal(1, r.Code);
        Assert.Contains("Can't find template \"toplevel\"", r.Out);
    }

    [Fact]
    public void AnExceptionOutOfTheIlMainIsReportedAndExitsWithOne()
    {
        var r = Lanlador.RunIl(Lanlador.Folder("print(\"x\");\n5(1)"));
        Assert.Equal(1, r.Code);
        Assert.Contains("System.Exception: Failing CCall @file \"p.lanlador\":2", r.Out);
    }
}
