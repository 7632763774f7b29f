// Job A1 and A2: the inputs of a compile, its builtin definitions and its options' sources.
public class CompileTests
{
    [Fact]
    public void ArithmeticAndIfRunThroughTheDefinitions()
    {
        var r = Lanlador.RunCs(Lanlador.Folder("def f(k): if k < 2 then 1 else k * f(k - 1); f(5) - 100 / 7 % 4 + -1"));
        Assert.Equal(117, r.Code);
    }

    [Fact]
    public void InputsFromFilesAfterADashAndStandardInputJoinIntoOneProgram()
    {
        var dir = Lanlador.Folder("def x: 40;", ("q.lanlador", "x + 2"));
        Assert.Equal(42, Lanlador.RunCs(dir, "p.lanlador - q.lanlador").Code);
        Assert.Equal(42, Lanlador.RunCs(dir, "", input: "40 + 2").Code);
    }

    [Fact]
    public void DefinitionsAndIncludesComeFromTheirFilesAndPrefixes()
    {
        var dir = Lanlador.Folder("include \"two.lanlador\"; twice(two)",
            ("mine.lanlador", "def twice(x): \"int64 [.module aflruntime.netmodule]LanladorRuntime.Lanlador::Times(int64,int64)\"(x, 2)"));
        Directory.CreateDirectory(Path.Combine(dir, "inc"));
        File.WriteAllText(Path.Combine(dir, "inc", "two.lanlador"), "def two: 2;");
        Assert.Equal(4, Lanlador.RunCs(dir, "/use=mine.lanlador /i=inc/ p.lanlador").Code);
        // A prefix naming no folder is passed over.
        Assert.Equal(4, Lanlador.RunCs(dir, "/use=mine.lanlador /i=nodir/;inc/ p.lanlador").Code);

        var withoutDefs = Lanlador.Compile(dir, "/q /use- /cs p.lanlador");
        Assert.Equal(1, withoutDefs.Code);
        Assert.Contains("Undefined name: \"twice\"", withoutDefs.Out);
        var missing = Lanlador.Compile(dir, "/q /use=none.lanlador /cs p.lanlador");
        Assert.Contains("Can't find file \"none.lanlador\"", missing.Out);
    }

    [Fact]
    public void OptionsComeFromLanladorConfigAndArgumentFiles()
    {
        var dir = Lanlador.Folder("7", ("lanlador.config", "# the defaults\n\nn=fromconfig\n"), ("more.txt", "/q\n/tr\n"));
        var r = Lanlador.Compile(dir, "/a=more.txt /cs p.lanlador");
        Assert.Equal(0, r.Code);
        Assert.DoesNotContain("LANLADOR Compiler", r.Out);
        var cs = File.ReadAllText(Path.Combine(dir, "p.cs"));
        Assert.Contains("namespace fromconfig", cs);
        Assert.Contains("Lanlador.TraceCode", cs);

        Lanlador.Compile(dir, "/q /a- /cs p.lanlador");
        Assert.Contains("namespace p {", File.ReadAllText(Path.Combine(dir, "p.cs")));
    }
}
