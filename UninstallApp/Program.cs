/*
 * Starts the system folder's msiexec.exe with "/i" and the path given by each "/u=<path>"
 * argument.
 */
using System;

namespace UninstallApp
{
    internal class Program
    {
        private static void Main(string[] args)
        {
            foreach (string arg in args)
            {

                // Only the text between the first and second '=' is used, so "/u=a=b" yields "a".
                string[] parts = arg.Split('=');
                if (parts[0].ToLower() == "/u" && parts.Length > 1)
                {
                    string MsiUnInstallPath = parts[1];

                    string system = Environment.GetFolderPath(Environment.SpecialFolder.System);
                    System.Diagnostics.Process proc = new System.Diagnostics.Process();
                    proc.StartInfo.FileName = system + "\\msiexec.exe";
                    // Quotes are removed before re-quoting, so a path with spaces stays one
                    // argument.
                    proc.StartInfo.Arguments = " /i \"" + MsiUnInstallPath.Replace("\"", "") + "\"";
                    // Nothing waits for exit, so each matching argument starts its own process.
                    proc.Start();
                }
            }
        }
    }
}
