using System;
using System.IO;

// The label program's folder is a setting of the whole process.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

// Points the utility library at the label program's stand-in with its printers, in a folder of the test's own.
public class LabelProgram : IDisposable
{
    public readonly string Home = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
    public static readonly string Repository = FindRepository();
    public static readonly string Samples = Path.Combine(Repository, "samples");

    public LabelProgram()
    {
        Directory.CreateDirectory(Home);
        File.Copy(Path.Combine(Repository, "stubs", "labelprogram", "printers.txt"), Path.Combine(Home, "printers.txt"));
        Environment.SetEnvironmentVariable("LABEL_PROGRAM_HOME", Home);
        // Windows names the search path "Path"; Utility.setDllImportPath reads it by that name.
        Environment.SetEnvironmentVariable("Path", Environment.GetEnvironmentVariable("PATH"));
    }

    public string Spool => File.ReadAllText(Path.Combine(Home, "spool.txt"));

    public string NewFolder()
    {
        string folder = Path.Combine(Home, Path.GetRandomFileName());
        Directory.CreateDirectory(folder);
        return folder;
    }

    static string FindRepository()
    {
        string folder = AppDomain.CurrentDomain.BaseDirectory;
        while (!Directory.Exists(Path.Combine(folder, "samples")))
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar));
        return folder;
    }

    public void Dispose() => Directory.Delete(Home, true);
}
