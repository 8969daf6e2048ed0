using System;
using System.Diagnostics;
using System.IO;
using Xunit;

public class UninstallTest
{
    // Needs stubs/start, which installs the msiexec stand-in where the program looks for it.
    [Fact]
    public void EachUninstallSwitchStartsMsiexecWithTheQuotedPath()
    {
        string log = Path.GetTempFileName();
        var psi = new ProcessStartInfo("mono")
        {
            Arguments = "UninstallApp.exe \"/u=/tmp/my setup/a.msi\" \"/U=\\\"/tmp/b.msi\\\"\" /u /x=/tmp/c.msi",
            WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
            UseShellExecute = false,
        };
        psi.EnvironmentVariables["MSIEXEC_LOG"] = log;
        using (Process program = Process.Start(psi))
        {
            program.WaitForExit();
            Assert.Equal(0, program.ExitCode);
        }
        // The program does not wait for msiexec: both run at once, in either order.
        string[] lines = File.ReadAllLines(log);
        for (int i = 0; i < 100 && lines.Length < 2; i++)
        {
            System.Threading.Thread.Sleep(100);
            lines = File.ReadAllLines(log);
        }
        Array.Sort(lines, StringComparer.Ordinal);

        Assert.Equal(new[] { "msiexec\t/i\t/tmp/b.msi", "msiexec\t/i\t/tmp/my setup/a.msi" }, lines);
    }
}
