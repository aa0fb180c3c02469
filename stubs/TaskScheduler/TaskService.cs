// Stand-in for the Windows Task Scheduler as reached through Microsoft.Win32.TaskScheduler (the served wrapper
// needs COM, which Mono lacks). Folders are directories and each registered task is one XML file in the layout
// of the Task Scheduler schema, under the folder that the environment variable TASKSCHEDULER_STANDIN_ROOT names
// (default: <LocalApplicationData>/TaskSchedulerStandIn). What Windows refuses to register is refused here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace Microsoft.Win32.TaskScheduler
{
    /// <summary>
    /// What happens when a task of another instance is still running.
    /// </summary>
    public enum TaskInstancesPolicy
    {
        /// <summary>Run in parallel.</summary>
        Parallel,
        /// <summary>Queue the new instance.</summary>
        Queue,
        /// <summary>Skip the new instance.</summary>
        IgnoreNew
    }

    /// <summary>
    /// Privilege level of the task.
    /// </summary>
    public enum TaskRunLevel
    {
        /// <summary>Least privileges.</summary>
        LUA,
        /// <summary>Highest privileges.</summary>
        Highest
    }

    /// <summary>
    /// How the task's account logs on.
    /// </summary>
    public enum TaskLogonType
    {
        /// <summary>Not set.</summary>
        None = 0,
        /// <summary>With the account's password, which registration needs.</summary>
        Password = 1,
        /// <summary>As a service account (SYSTEM), without a password.</summary>
        ServiceAccount = 5
    }

    /// <summary>
    /// Registration mode.
    /// </summary>
    public enum TaskCreation
    {
        /// <summary>Registers a new task or replaces the task of the same name.</summary>
        CreateOrUpdate = 6
    }

    /// <summary>
    /// Connection to the task store.
    /// </summary>
    public sealed class TaskService : IDisposable
    {
        private const string RootVariable = "TASKSCHEDULER_STANDIN_ROOT";

        /// <summary>
        /// Opens the store, creating its folder when missing.
        /// </summary>
        public TaskService()
        {
            string root = Environment.GetEnvironmentVariable(RootVariable);
            if (string.IsNullOrEmpty(root))
                root = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TaskSchedulerStandIn");
            Directory.CreateDirectory(root);
            RootFolder = new TaskFolder(root, "\\");
        }

        /// <summary>
        /// The root folder "\".
        /// </summary>
        public TaskFolder RootFolder { get; }

        /// <summary>
        /// A new, empty task definition.
        /// </summary>
        public TaskDefinition NewTask()
        {
            return new TaskDefinition();
        }

        /// <summary>
        /// Nothing to release: the store is plain files.
        /// </summary>
        public void Dispose()
        {
        }
    }

    /// <summary>
    /// A task folder.
    /// </summary>
    public sealed class TaskFolder
    {
        private readonly string _directory;

        internal TaskFolder(string directory, string name)
        {
            _directory = directory;
            Name = name;
        }

        /// <summary>
        /// The folder's name.
        /// </summary>
        public string Name { get; }

        /// <summary>
        /// The folders below this one.
        /// </summary>
        public IEnumerable<TaskFolder> SubFolders
        {
            get
            {
                return Directory.GetDirectories(_directory)
                                .Select(d => new TaskFolder(d, Path.GetFileName(d)))
                                .ToList();
            }
        }

        /// <summary>
        /// Creates a folder below this one; one of the same name (ignoring case) must not exist.
        /// </summary>
        public TaskFolder CreateFolder(string subFolderName)
        {
            CheckName(subFolderName, "folder");
            if (Find(Directory.GetDirectories(_directory), subFolderName) != null)
                throw new IOException("Cannot create a file when that file already exists. (Exception from HRESULT: 0x800700B7)");
            return new TaskFolder(Directory.CreateDirectory(Path.Combine(_directory, subFolderName)).FullName, subFolderName);
        }

        /// <summary>
        /// Registers the task under the definition's own account and logon type, replacing one of the same name.
        /// </summary>
        public void RegisterTaskDefinition(string path, TaskDefinition definition)
        {
            RegisterTaskDefinition(path, definition, TaskCreation.CreateOrUpdate, definition.Principal.UserId, null,
                                   definition.Principal.LogonType);
        }

        /// <summary>
        /// Registers the task to run as the given account, replacing one of the same name. The password is
        /// checked for presence but not kept.
        /// </summary>
        public void RegisterTaskDefinition(string path, TaskDefinition definition, TaskCreation createType, string userId,
                                           string password, TaskLogonType logonType)
        {
            CheckName(path, "task");
            if (logonType == TaskLogonType.Password && string.IsNullOrEmpty(password))
                throw new UnauthorizedAccessException("The user name or password is incorrect. (Exception from HRESULT: 0x8007052E)");
            if (logonType == TaskLogonType.ServiceAccount && !string.IsNullOrEmpty(password))
                throw new ArgumentException("A service account task takes no password. (Exception from HRESULT: 0x80070057)");
            if (definition.Actions.Count == 0)
                throw new InvalidOperationException("The task has no action. (Exception from HRESULT: 0x80041319)");
            foreach (Trigger trigger in definition.Triggers)
            {
                TimeSpan interval = trigger.Repetition.Interval, duration = trigger.Repetition.Duration;
                if (interval != TimeSpan.Zero && (interval < TimeSpan.FromMinutes(1) || interval > TimeSpan.FromDays(31)))
                    throw new ArgumentOutOfRangeException(nameof(trigger.Repetition.Interval), interval,
                        "The repetition interval must lie between 1 minute and 31 days. (Exception from HRESULT: 0x80041318)");
                if (duration != TimeSpan.Zero && duration < TimeSpan.FromMinutes(1))
                    throw new ArgumentOutOfRangeException(nameof(trigger.Repetition.Duration), duration,
                        "The repetition duration must be at least 1 minute. (Exception from HRESULT: 0x80041318)");
            }
            XNamespace ns = "http://schemas.microsoft.com/windows/2004/02/mit/task";
            XElement actions = new XElement(ns + "Actions", new XAttribute("Context", "Author"));
            foreach (ExecAction action in definition.Actions)
            {
                if (string.IsNullOrWhiteSpace(action.Path))
                    throw new ArgumentException("The task XML is missing a required element or attribute: Command. (Exception from HRESULT: 0x80041319)");
                actions.Add(new XElement(ns + "Exec",
                                         new XElement(ns + "Command", action.Path),
                                         action.Arguments == null ? null : new XElement(ns + "Arguments", action.Arguments)));
            }
            XElement triggers = new XElement(ns + "Triggers");
            foreach (DailyTrigger trigger in definition.Triggers)
            {
                RepetitionPattern r = trigger.Repetition;
                triggers.Add(new XElement(ns + "CalendarTrigger",
                    r.Interval == TimeSpan.Zero
                        ? null
                        : new XElement(ns + "Repetition",
                                       new XElement(ns + "Interval", XmlConvert.ToString(r.Interval)),
                                       r.Duration == TimeSpan.Zero ? null : new XElement(ns + "Duration", XmlConvert.ToString(r.Duration))),
                    new XElement(ns + "StartBoundary", trigger.StartBoundary.ToString("s")),
                    new XElement(ns + "ScheduleByDay", new XElement(ns + "DaysInterval", trigger.DaysInterval))));
            }
            TaskRegistrationInfo info = definition.RegistrationInfo;
            XDocument task = new XDocument(new XElement(ns + "Task", new XAttribute("version", "1.2"),
                new XElement(ns + "RegistrationInfo",
                             new XElement(ns + "Date", info.Date.ToString("s")),
                             new XElement(ns + "Author", info.Author),
                             new XElement(ns + "Description", info.Description)),
                triggers,
                new XElement(ns + "Principals",
                             new XElement(ns + "Principal", new XAttribute("id", "Author"),
                                          new XElement(ns + "UserId", userId),
                                          new XElement(ns + "LogonType", logonType),
                                          new XElement(ns + "RunLevel",
                                                       definition.Principal.RunLevel == TaskRunLevel.Highest ? "HighestAvailable" : "LeastPrivilege"))),
                new XElement(ns + "Settings", new XElement(ns + "MultipleInstancesPolicy", definition.Settings.MultipleInstances)),
                actions));
            string existing = Find(Directory.GetFiles(_directory), path);
            if (existing != null)
                File.Delete(existing);
            task.Save(Path.Combine(_directory, path));
        }

        private static string Find(IEnumerable<string> paths, string name)
        {
            return paths.FirstOrDefault(p => string.Equals(Path.GetFileName(p), name, StringComparison.OrdinalIgnoreCase));
        }

        private static void CheckName(string name, string what)
        {
            if (string.IsNullOrEmpty(name) || name.Trim() != name || name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
                throw new ArgumentException("The " + what + " name \"" + name + "\" is not valid. (Exception from HRESULT: 0x8007007B)");
        }
    }

    /// <summary>
    /// A task to register.
    /// </summary>
    public sealed class TaskDefinition
    {
        internal TaskDefinition()
        {
        }

        /// <summary>Author, date and description.</summary>
        public TaskRegistrationInfo RegistrationInfo { get; } = new TaskRegistrationInfo();

        /// <summary>Run settings.</summary>
        public TaskSettings Settings { get; } = new TaskSettings();

        /// <summary>The account the task runs as.</summary>
        public TaskPrincipal Principal { get; } = new TaskPrincipal();

        /// <summary>When the task runs.</summary>
        public List<Trigger> Triggers { get; } = new List<Trigger>();

        /// <summary>What the task runs.</summary>
        public List<Action> Actions { get; } = new List<Action>();
    }

    /// <summary>
    /// Author, date and description of a task.
    /// </summary>
    public sealed class TaskRegistrationInfo
    {
        /// <summary>The author.</summary>
        public string Author { get; set; }

        /// <summary>The registration date.</summary>
        public DateTime Date { get; set; }

        /// <summary>The description.</summary>
        public string Description { get; set; }
    }

    /// <summary>
    /// Run settings of a task.
    /// </summary>
    public sealed class TaskSettings
    {
        /// <summary>What happens when an instance is still running.</summary>
        public TaskInstancesPolicy MultipleInstances { get; set; } = TaskInstancesPolicy.IgnoreNew;
    }

    /// <summary>
    /// The account a task runs as.
    /// </summary>
    public sealed class TaskPrincipal
    {
        /// <summary>The privilege level.</summary>
        public TaskRunLevel RunLevel { get; set; }

        /// <summary>The account.</summary>
        public string UserId { get; set; }

        /// <summary>How the account logs on.</summary>
        public TaskLogonType LogonType { get; set; }
    }

    /// <summary>
    /// When a task runs.
    /// </summary>
    public abstract class Trigger
    {
        /// <summary>The first run.</summary>
        public DateTime StartBoundary { get; set; }

        /// <summary>Repetition after each start (zero interval: none).</summary>
        public RepetitionPattern Repetition { get; } = new RepetitionPattern();
    }

    /// <summary>
    /// Repeats a started task.
    /// </summary>
    public sealed class RepetitionPattern
    {
        /// <summary>Time between runs.</summary>
        public TimeSpan Interval { get; set; }

        /// <summary>How long to repeat; zero repeats indefinitely.</summary>
        public TimeSpan Duration { get; set; }
    }

    /// <summary>
    /// Runs a task every n days.
    /// </summary>
    public sealed class DailyTrigger : Trigger
    {
        /// <summary>
        /// Creates the trigger for every daysInterval days.
        /// </summary>
        public DailyTrigger(short daysInterval)
        {
            DaysInterval = daysInterval;
        }

        /// <summary>Days between runs.</summary>
        public short DaysInterval { get; }
    }

    /// <summary>
    /// What a task runs.
    /// </summary>
    public abstract class Action
    {
    }

    /// <summary>
    /// Runs a program.
    /// </summary>
    public sealed class ExecAction : Action
    {
        /// <summary>The program.</summary>
        public string Path { get; set; }

        /// <summary>Its arguments; null writes none.</summary>
        public string Arguments { get; set; }
    }
}
