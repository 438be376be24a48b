using System;
using System.IO;
using TaskScheduler;

internal sealed partial class DeploymentTasks {
    /// <summary>
    /// The scheduled task that runs the reminder batch (LanroRexProcessor.exe) once a day.
    /// </summary>
    const string TaskName = "LanroRex Reminders";

    public void PreInstall() {
        if (!IsUserAnAdmin())
            throw new UnauthorizedAccessException("LanroRex must be installed by an administrator.");
    }

    public void Install() {
        foreach (string path in paths)
            Directory.CreateDirectory(OnThisMachine(path));

        ITaskService service = new TaskSchedulerClass();
        service.Connect();
        ITaskDefinition task = service.NewTask(0);
        task.RegistrationInfo.Description = "Runs the LanroRex reminder processing once a day.";
        IDailyTrigger trigger = (IDailyTrigger)task.Triggers.Create(_TASK_TRIGGER_TYPE2.TASK_TRIGGER_DAILY);
        trigger.StartBoundary = DateTime.Today.ToString("yyyy-MM-dd'T'HH:mm:ss");
        trigger.DaysInterval = 1;
        IExecAction action = (IExecAction)task.Actions.Create(_TASK_ACTION_TYPE.TASK_ACTION_EXEC);
        action.Path = BatchPath();
        service.GetFolder(@"\").RegisterTaskDefinition(TaskName, task, (int)_TASK_CREATION.TASK_CREATE_OR_UPDATE,
            "SYSTEM", null, _TASK_LOGON_TYPE.TASK_LOGON_SERVICE_ACCOUNT, "");
    }

    public void Uninstall() {
        ITaskService service = new TaskSchedulerClass();
        service.Connect();
        service.GetFolder(@"\").DeleteTask(TaskName, 0);
    }

    /// <summary>
    /// The reminder batch: the setting LANROREX_BATCH, else LanroRexProcessor.exe beside these installer actions.
    /// </summary>
    static string BatchPath() {
        string batch = Environment.GetEnvironmentVariable("LANROREX_BATCH");
        if (string.IsNullOrEmpty(batch))
            batch = Path.Combine(Path.GetDirectoryName(typeof(DeploymentTasks).Assembly.Location), "LanroRexProcessor.exe");
        return batch;
    }

    /// <summary>
    /// A c:\ path as this machine has it: on Windows as it is; elsewhere under the folder the setting
    /// LANROREX_DRIVE_C names for drive c: (default /).
    /// </summary>
    static string OnThisMachine(string path) {
        if (Path.DirectorySeparatorChar == '\\')
            return path;
        string driveC = Environment.GetEnvironmentVariable("LANROREX_DRIVE_C");
        if (string.IsNullOrEmpty(driveC))
            driveC = "/";
        return Path.Combine(driveC, path.Substring(@"c:\".Length).Replace('\\', '/'));
    }
}
