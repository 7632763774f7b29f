// Job A7: the runtime's library as programs reach it through the builtin definitions.
public class LibraryTests
{
    [Fact]
    public void StringsConversionAndComparison()
    {
        var r = Lanlador.RunCs(Lanlador.Folder(
            "print(string(int(\"0x1f\") + int(\" -12\"))); print(string(int(\"12.5\") + int(\"0xFfg\"))); " +
            "print(typeName(\"s\")); print(string(\"b\" < \"a\")); " +
            "print(\"čaj \\\"č\\\"\"); if 2 < 3 then \"yes\" else \"no\""));
        Assert.Equal("19\n267\nString\nFalse\nčaj \"č\"\nyes\n", r.Out);
    }

    [Fact]
    public void ReferenceCellsAndThreadSafeReferences()
    {
        var r = Lanlador.RunCs(Lanlador.Folder(
            "def n = 1; def t: threadSafeRef(1); n.set(n.get() + 1); t.set(7); " +
            "start(thread((x): print(string(x + t.get())), 40)); print(string(n.get() + t.get())); 0"));
        Assert.Equal(new[] { "41", "9" }, r.Out.Split('\n', StringSplitOptions.RemoveEmptyEntries).Order());
    }

    [Fact]
    public void FilesAreWrittenAndReadBack()
    {
        var dir = Lanlador.Folder("def s: create(\"f.txt\"); write(s, \"abc 42\"); close(s); " +
            "def r: openRead(\"f.txt\"); def text: read(r, 3); close(r); text");
        Assert.Equal("abc\n", Lanlador.RunCs(dir).Out);
        Assert.Equal("abc 42", File.ReadAllText(Path.Combine(dir, "f.txt")));
    }

    [Fact]
    public void CatchThrowAndExceptionHandlers()
    {
        var r = Lanlador.RunCs(Lanlador.Folder(
            "def div(a, b): a / b; print(catch k: (k'{\"thrown\"}; \"not\")); " +
            "print(catch k: div{'(1, 0), '{e}: k'{typeName(e)}}); print(string(div(9, 2))); 0"));
        Assert.Equal("thrown\nDivideByZeroException\n4\n", r.Out);
    }

    [Fact]
    public void AtEndRunsWhenItsFrameIsCollected()
    {
        var r = Lanlador.RunCs(Lanlador.Folder(
            "def f(x): { print(x) atEnd print(\"end of frame\") }; " +
            "def loop(i): if i < 5000 then loop(i + 1) else \"done\"; f(\"body\"); loop(0)"));
        Assert.Equal("body\nend of frame\ndone\n", r.Out);
    }

    [Fact]
    public void AProgramWithAThreadSafeReferenceEndsEveryTime()
    {
        var dir = Lanlador.Folder("def r1: threadSafeRef(100); r1.set(1); " +
            "start(thread((x): { r1.set(r1.get() + x); print(string(r1.get())) }, 5)); \"main done\"");
        Assert.Contains("main done", Lanlador.RunCs(dir).Out);
        for (var i = 0; i < 10; i++)
            Assert.Equal(0, Lanlador.Exec(dir, "timeout", "20 mono p.exe").Code);
    }

    [Fact]
    public void AFailingDefaultHandlerEndsTheRun()
    {
        // atEnd frames collected at exit print to an output that is closed by then.
        var dir = Lanlador.Folder("def f(x): { print(string(x)) atEnd print(\"frame gone\") }; " +
            "f(1); f(2); f(3); f(4); f(5); f(6); \"end\"");
        Assert.Equal(0, Lanlador.RunCs(dir).Code);
        for (var i = 0; i < 10; i++)
            Assert.Equal(0, Lanlador.Exec(dir, "timeout", "20 mono p.exe").Code);
        Assert.Equal(1, Lanlador.Exec(dir, "bash", "-c \"timeout 20 mono p.exe | true; exit ${PIPESTATUS[0]}\"").Code);
    }
}
