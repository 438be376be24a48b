/*
 * Runs DeploymentTasks against a fresh temporary root for each test. The constructor points drive
 * c:, the task folder and the batch path at that root through environment variables, and Dispose
 * deletes the root again. The tests then read the XML file that task registration writes to see
 * what Install and Uninstall did.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using Xunit;

// The installer actions of 003 (DeploymentTasks), run against the TaskScheduler stand-in and the shell32 map
// in stubs/, with drive c: and the task folder in a temporary folder. Runs as root, the administrator here.
public class DeploymentTasksTests : IDisposable
{
    static readonly XNamespace Ns = "http://schemas.microsoft.com/windows/2004/02/mit/task";
    /// <summary>
    /// Each test instance gets its own folder under the temp path, so leftovers from one run cannot
    /// satisfy another's assertions.
    /// </summary>
    readonly string root = Path.Combine(Path.GetTempPath(), "DeploymentActionsTests-" + Guid.NewGuid().ToString("N"));
    readonly string batch;

    [DllImport("libc")]
    static extern int seteuid(uint euid);

    public DeploymentTasksTests()
    {
        Directory.CreateDirectory(root);
        batch = Path.Combine(root, "bin", "LanroRexProcessor.exe");
        // These settings are process-wide and are read later by OnThisMachine, Connect and
        // BatchPath, so they must be set before any DeploymentTasks method runs.
        Environment.SetEnvironmentVariable("LANROREX_DRIVE_C", Path.Combine(root, "c"));
        Environment.SetEnvironmentVariable("TASKSCHEDULER_TASKS", Path.Combine(root, "Tasks"));
        Environment.SetEnvironmentVariable("LANROREX_BATCH", batch);
    }

    public void Dispose()
    {
        Directory.Delete(root, true);
    }

    string TaskFile
    {
        get { return Path.Combine(root, "Tasks", "LanroRex Reminders"); }
    }

    [Fact]
    public void PreInstall_by_a_user_who_is_not_an_administrator_is_refused()
    {
        // Lowering the effective uid to 65534 makes the administrator check fail; the finally
        // block restores uid 0 so that the other tests still run as root.
        Assert.Equal(0, seteuid(65534)); // nobody
        try
        {
            Assert.Throws<UnauthorizedAccessException>(() => new DeploymentTasks().PreInstall());
        }
        finally
        {
            Assert.Equal(0, seteuid(0));
        }
    }

    [Fact]
    public void Install_creates_the_folders_and_a_daily_task_that_runs_the_batch()
    {
        DeploymentTasks tasks = new DeploymentTasks();
        tasks.PreInstall();
        tasks.Install();

        // With drive c: mapped to root/c, the folders Install creates should show up under that
        // mapped root.
        Assert.True(Directory.Exists(Path.Combine(root, "c", "Portal", "Scripts")));
        XElement task = XElement.Load(TaskFile);
        Assert.Equal(batch, (string)task.Element(Ns + "Actions").Element(Ns + "Exec").Element(Ns + "Command"));
        XElement trigger = task.Element(Ns + "Triggers").Element(Ns + "CalendarTrigger");
        // The trigger's interval is read back from the saved XML, so this checks what was
        // registered and not only the in-memory definition.
        Assert.Equal("1", (string)trigger.Element(Ns + "ScheduleByDay").Element(Ns + "DaysInterval"));
    }

    [Fact]
    public void Uninstall_removes_the_task()
    {
        DeploymentTasks tasks = new DeploymentTasks();
        // PreInstall is skipped here because only registration and deletion are under test.
        tasks.Install();
        Assert.True(File.Exists(TaskFile));

        tasks.Uninstall();

        Assert.False(File.Exists(TaskFile));
    }
}
