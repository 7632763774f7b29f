using System.Diagnostics;

// The compiler run as its users run it (dotnet lanlador.dll, with the builtin definitions and the
// CIL template beside it), and the emitted program built with the runtime and run under mono.
static class Lanlador
{
    public static readonly string Repo = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../.."));
    public static readonly string Defs = Path.Combine(Repo, "002_LANLADOR/compiler/");
    static readonly string RuntimeSources = string.Join(" ",
        new[] { "001_LanladorRuntime/src", "002_LANLADOR/src/PatternMatching", "002_LANLADOR/src/CommandLine",
                "002_LANLADOR/src/Utilities", "002_LANLADOR/src/Keywords" }
        .Select(d => Path.Combine(Repo, d, "*.cs")));
    static readonly Lazy<string> Netmodule = new(() =>
    {
        var dir = Directory.CreateTempSubdirectory("aflruntime").FullName;
        Exec(dir, "sh", $"-c \"mcs -target:module -out:aflruntime.netmodule {RuntimeSources}\"");
        return Path.Combine(dir, "aflruntime.netmodule");
    });

    public record Result(int Code, string Out);

    public static Result Exec(string dir, string file, string args, string input = null)
    {
        var p = Process.Start(new ProcessStartInfo(file, args)
        {
            WorkingDirectory = dir, RedirectStandardOutput = true, RedirectStandardError = true,
            RedirectStandardInput = true, UseShellExecute = false,
        });
        if (input != null) p.StandardInput.Write(input);
        p.StandardInput.Close();
        var err = p.StandardError.ReadToEndAsync();
        var output = p.StandardOutput.ReadToEnd();
        p.WaitForExit();
        return new Result(p.ExitCode, output + err.Result);
    }

    // A folder of its own holding the given files, the program being p.lanlador.
    public static string Folder(string program, params (string Name, string Text)[] files)
    {
        var dir = Directory.CreateTempSubdirectory("lanlador").FullName;
        File.WriteAllText(Path.Combine(dir, "p.lanlador"), program);
        foreach (var (name, text) in files) File.WriteAllText(Path.Combine(dir, name), text);
        return dir;
    }

    public static Result Compile(string dir, string args, string input = null) =>
        Exec(dir, "dotnet", $"{Path.Combine(AppContext.BaseDirectory, "lanlador.dll")} /p={Defs} {args}", input);

    // The inputs (p.lanlador by default) through /cs, mcs and mono; the compile must succeed.
    public static Result RunCs(string dir, string args = "p.lanlador", string runArgs = "", string input = null)
    {
        var compiled = Compile(dir, $"/q /cs=p.cs {args}", input);
        if (compiled.Code != 0) throw new Exception(compiled.Out);
        var built = Exec(dir, "sh", $"-c \"mcs -out:p.exe p.cs {RuntimeSources}\"");
        if (built.Code != 0) throw new Exception(built.Out);
        return Exec(dir, "mono", "p.exe " + runArgs);
    }

    // p.lanlador through /il, ilasm against the runtime netmodule, and mono.
    public static Result RunIl(string dir, string args = "p.lanlador", string runArgs = "")
    {
        var compiled = Compile(dir, $"/q /il=p.il {args}");
        if (compiled.Code != 0) throw new Exception(compiled.Out);
        File.Copy(Netmodule.Value, Path.Combine(dir, "aflruntime.netmodule"), true);
        var built = Exec(dir, "ilasm", "p.il");
        if (built.Code != 0) throw new Exception(built.Out);
        return Exec(dir, "mono", "p.exe " + runArgs);
    }
}
