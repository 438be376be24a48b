// Stand-in for the Windows Task Scheduler 2.0 COM interop (namespace TaskScheduler, the tlbimp of taskschd.dll,
// "TaskScheduler 1.1 Type Library"), with only the members LanroRex's installer actions (003) call.
// As Windows does in %SystemRoot%\System32\Tasks, each registered task is kept as an XML file named after the task,
// in the folder the environment variable TASKSCHEDULER_TASKS names (default /var/lib/TaskScheduler/Tasks).
// Tasks are registered and deleted only; nothing runs them here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;

namespace TaskScheduler
{
    public enum _TASK_TRIGGER_TYPE2 { TASK_TRIGGER_DAILY = 2 }

    public enum _TASK_ACTION_TYPE { TASK_ACTION_EXEC = 0 }

    public enum _TASK_CREATION { TASK_CREATE_OR_UPDATE = 6 }

    public enum _TASK_LOGON_TYPE { TASK_LOGON_SERVICE_ACCOUNT = 5 }

    public interface ITaskService
    {
        void Connect(object serverName = null, object user = null, object domain = null, object password = null);
        ITaskFolder GetFolder(string path);
        ITaskDefinition NewTask(uint flags);
    }

    public interface ITaskFolder
    {
        IRegisteredTask RegisterTaskDefinition(string path, ITaskDefinition pDefinition, int flags, object userId,
            object password, _TASK_LOGON_TYPE logonType, object sddl = null);
        void DeleteTask(string name, int flags);
    }

    public interface IRegisteredTask
    {
    }

    public interface ITaskDefinition
    {
        IRegistrationInfo RegistrationInfo { get; }
        ITriggerCollection Triggers { get; }
        IActionCollection Actions { get; }
    }

    public interface IRegistrationInfo
    {
        string Description { get; set; }
    }

    public interface ITriggerCollection
    {
        ITrigger Create(_TASK_TRIGGER_TYPE2 type);
    }

    public interface ITrigger
    {
        string StartBoundary { get; set; }
    }

    public interface IDailyTrigger : ITrigger
    {
        short DaysInterval { get; set; }
    }

    public interface IActionCollection
    {
        IAction Create(_TASK_ACTION_TYPE type);
    }

    public interface IAction
    {
    }

    public interface IExecAction : IAction
    {
        string Path { get; set; }
        string Arguments { get; set; }
    }

    public class TaskSchedulerClass : ITaskService
    {
        string tasksFolder;

        /// <summary>
        /// The server, user, domain and password are ignored in this stub, which only picks and
        /// creates the tasks folder; the real service can use them to connect to another computer.
        /// </summary>
        public void Connect(object serverName = null, object user = null, object domain = null, object password = null)
        {
            tasksFolder = Environment.GetEnvironmentVariable("TASKSCHEDULER_TASKS");
            if (string.IsNullOrEmpty(tasksFolder))
                tasksFolder = "/var/lib/TaskScheduler/Tasks";
            Directory.CreateDirectory(tasksFolder);
        }

        public ITaskFolder GetFolder(string path)
        {
            if (tasksFolder == null)
                throw new InvalidOperationException("The Task Scheduler service is not connected.");
            // Only the root folder \ is served by this stub; the real service also opens
            // subfolders by path.
            if (path != "\\")
                throw new DirectoryNotFoundException("Task folder not found: " + path);
            return new TaskFolder(tasksFolder);
        }

        public ITaskDefinition NewTask(uint flags)
        {
            return new TaskDefinition();
        }
    }

    class TaskFolder : ITaskFolder
    {
        static readonly XNamespace Ns = "http://schemas.microsoft.com/windows/2004/02/mit/task";
        readonly string folder;

        public TaskFolder(string folder)
        {
            this.folder = folder;
        }

        /// <summary>
        /// The flags, password and sddl are ignored here, so the file is always written over; the
        /// real service honours the creation flags, for example refusing an existing task under
        /// TASK_CREATE.
        /// </summary>
        public IRegisteredTask RegisterTaskDefinition(string path, ITaskDefinition pDefinition, int flags, object userId,
            object password, _TASK_LOGON_TYPE logonType, object sddl = null)
        {
            string file = Path.Combine(folder, path);
            TaskDefinition definition = (TaskDefinition)pDefinition;
            XElement triggers = new XElement(Ns + "Triggers");
            foreach (DailyTrigger trigger in definition.TriggerList)
                triggers.Add(new XElement(Ns + "CalendarTrigger",
                    new XElement(Ns + "StartBoundary", trigger.StartBoundary),
                    new XElement(Ns + "ScheduleByDay", new XElement(Ns + "DaysInterval", trigger.DaysInterval))));
            XElement actions = new XElement(Ns + "Actions");
            foreach (ExecAction action in definition.ActionList)
                actions.Add(new XElement(Ns + "Exec",
                    new XElement(Ns + "Command", action.Path),
                    new XElement(Ns + "Arguments", action.Arguments ?? "")));
            new XDocument(new XElement(Ns + "Task",
                new XElement(Ns + "RegistrationInfo", new XElement(Ns + "Description", definition.RegistrationInfo.Description ?? "")),
                new XElement(Ns + "Principals", new XElement(Ns + "Principal",
                    new XElement(Ns + "UserId", userId ?? ""), new XElement(Ns + "LogonType", logonType))),
                triggers, actions)).Save(file);
            return new RegisteredTask();
        }

        public void DeleteTask(string name, int flags)
        {
            string file = Path.Combine(folder, name);
            if (!File.Exists(file))
                throw new FileNotFoundException("The task does not exist: " + name, file);
            File.Delete(file);
        }
    }

    class RegisteredTask : IRegisteredTask
    {
    }

    class TaskDefinition : ITaskDefinition, IRegistrationInfo, ITriggerCollection, IActionCollection
    {
        public readonly List<DailyTrigger> TriggerList = new List<DailyTrigger>();
        public readonly List<ExecAction> ActionList = new List<ExecAction>();

        public IRegistrationInfo RegistrationInfo { get { return this; } }
        public ITriggerCollection Triggers { get { return this; } }
        public IActionCollection Actions { get { return this; } }
        public string Description { get; set; }

        /// <summary>
        /// The type is ignored in this stub, so every trigger is a daily one; the real collection
        /// makes a trigger of the requested type.
        /// </summary>
        public ITrigger Create(_TASK_TRIGGER_TYPE2 type)
        {
            DailyTrigger trigger = new DailyTrigger { DaysInterval = 1 };
            TriggerList.Add(trigger);
            return trigger;
        }

        public IAction Create(_TASK_ACTION_TYPE type)
        {
            ExecAction action = new ExecAction();
            ActionList.Add(action);
            return action;
        }
    }

    class DailyTrigger : IDailyTrigger
    {
        public string StartBoundary { get; set; }
        public short DaysInterval { get; set; }
    }

    class ExecAction : IExecAction
    {
        public string Path { get; set; }
        public string Arguments { get; set; }
    }
}
