/*
 * Part of a partial class: imports the shell32 admin check and holds two folder paths under
 * c:\Portal.
 */
using Microsoft.Win32;
using System.Runtime.InteropServices;
using TaskScheduler;

internal sealed partial class DeploymentTasks {
    [DllImport("shell32.dll")]
    public static extern bool IsUserAnAdmin();

    string[] paths = { @"c:\Portal", @"c:\Portal\Scripts" };
}
