// Stands in for the Windows Task Scheduler 2.0 COM API (taskschd) for this program's tests and
// tries: this file implements the members declared in TaskSchedulerApi.cs.
//
// Storage: each registered task is one file "<task name>.xml", a small subset of the Task
// Scheduler's own task XML. The scheduler's root folder "\" is the directory named by the
// environment variable TASKSCHEDULER_DIR, or <LocalApplicationData>/TaskScheduler when that is not
// set; a folder "\A\B" is its subdirectory A/B. Nothing is cached in memory, so a task registered
// by one process is listed and can be deleted by a later one.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace TaskScheduler
{
    [Guid("0F87369F-A4E5-4CFC-BD3E-73E6154572DD")]
    public class TaskSchedulerClass : ITaskService
    {
        /// <summary>Does nothing: the tasks are files on this machine.</summary>
        public void Connect(object serverName, object user, object domain, object password)
        {
        }

        public ITaskDefinition NewTask(uint flags)
        {
            return new TaskDefinition();
        }

        /// <summary>
        /// "\" (or "") is the root folder, which is created when missing. Any other folder must
        /// already exist, else FileNotFoundException, the exception the COM API's "file not
        /// found" error becomes in .NET.
        /// </summary>
        public ITaskFolder GetFolder(string path)
        {
            string root = Environment.GetEnvironmentVariable("TASKSCHEDULER_DIR");
            if (string.IsNullOrEmpty(root))
                root = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TaskScheduler");
            Directory.CreateDirectory(root);

            string[] parts = (path ?? "").Split(new[] { '\\' }, StringSplitOptions.RemoveEmptyEntries);
            string dir = root;
            foreach (string part in parts)
                dir = Path.Combine(dir, TaskFolder.CheckName(part));
            if (!Directory.Exists(dir))
                throw new FileNotFoundException("The task folder " + path + " does not exist.", dir);
            return new TaskFolder(dir, "\\" + string.Join("\\", parts));
        }
    }

    internal sealed class TaskFolder : ITaskFolder
    {
        private const int TASK_ENUM_HIDDEN = 1;
        private const int TASK_CREATE = 2;
        private const int TASK_UPDATE = 4;

        private readonly string dir;
        private readonly string path;

        internal TaskFolder(string dir, string path)
        {
            this.dir = dir;
            this.path = path;
        }

        /// <summary>Returns the name if it can be one file or directory name, else throws.</summary>
        internal static string CheckName(string name)
        {
            if (string.IsNullOrEmpty(name) || name == "." || name == ".."
                || name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || name.IndexOfAny(new[] { '\\', '/' }) >= 0)
                throw new ArgumentException("Not a valid task or folder name: \"" + name + "\".");
            return name;
        }

        /// <summary>Lists the tasks in this folder, not in its subfolders; hidden ones only with flag 1.</summary>
        public IRegisteredTaskCollection GetTasks(int flags)
        {
            List<IRegisteredTask> tasks = Directory.GetFiles(dir, "*.xml")
                .OrderBy(file => file, StringComparer.OrdinalIgnoreCase)
                .Select(Load)
                .Where(task => (flags & TASK_ENUM_HIDDEN) != 0 || !task.Definition.Settings.Hidden)
                .ToList<IRegisteredTask>();
            return new RegisteredTaskCollection(tasks);
        }

        /// <summary>
        /// Takes the flags TASK_CREATE (2), TASK_UPDATE (4), or both (6: create or update, which
        /// replaces a task of the same name). The user, password, logon type and security
        /// descriptor are not kept.
        /// </summary>
        public IRegisteredTask RegisterTaskDefinition(string path, ITaskDefinition definition, int flags,
            object userId, object password, _TASK_LOGON_TYPE logonType, object sddl)
        {
            TaskDefinition taskDefinition = definition as TaskDefinition;
            if (taskDefinition == null)
                throw new ArgumentException("The definition must come from NewTask.", nameof(definition));
            if (flags == 0 || (flags & ~(TASK_CREATE | TASK_UPDATE)) != 0)
                throw new NotSupportedException("Only the flags 2 (create) and 4 (update) are supported, not " + flags + ".");

            string file = FileOf(path);
            bool exists = File.Exists(file);
            if (exists && (flags & TASK_UPDATE) == 0)
                throw new COMException("The task " + path + " already exists.", unchecked((int)0x800700B7));
            if (!exists && (flags & TASK_CREATE) == 0)
                throw new FileNotFoundException("The task " + path + " does not exist.", file);
            taskDefinition.ToXml().Save(file);
            return Load(file);
        }

        public void DeleteTask(string name, int flags)
        {
            string file = FileOf(name);
            if (!File.Exists(file))
                throw new FileNotFoundException("The task " + name + " does not exist.", file);
            File.Delete(file);
        }

        private string FileOf(string name)
        {
            return Path.Combine(dir, CheckName(name) + ".xml");
        }

        private RegisteredTask Load(string file)
        {
            string name = Path.GetFileNameWithoutExtension(file);
            string taskPath = (path == "\\" ? "" : path) + "\\" + name;
            return new RegisteredTask(name, taskPath, TaskDefinition.FromXml(XElement.Load(file)));
        }
    }

    internal sealed class RegisteredTask : IRegisteredTask
    {
        internal RegisteredTask(string name, string path, ITaskDefinition definition)
        {
            Name = name;
            Path = path;
            Definition = definition;
        }

        public string Name { get; }
        public string Path { get; }
        public ITaskDefinition Definition { get; }
    }

    internal sealed class RegisteredTaskCollection : IRegisteredTaskCollection
    {
        private readonly List<IRegisteredTask> items;

        internal RegisteredTaskCollection(List<IRegisteredTask> items)
        {
            this.items = items;
        }

        public int Count => items.Count;
        public IRegisteredTask this[object index] => TaskXml.At(items, Convert.ToInt32(index));
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    internal sealed class TaskDefinition : ITaskDefinition
    {
        private readonly TriggerCollection triggers = new TriggerCollection();
        private readonly ActionCollection actions = new ActionCollection();

        public IRegistrationInfo RegistrationInfo { get; } = new RegistrationInfo();
        public ITaskSettings Settings { get; } = new TaskSettings();
        public ITriggerCollection Triggers => triggers;
        public IActionCollection Actions => actions;

        /// <summary>The task's compatibility N is kept as the version "1.N" (V2 is "1.2").</summary>
        internal XElement ToXml()
        {
            return new XElement(TaskXml.Ns + "Task",
                new XAttribute("version", "1." + (int)Settings.Compatibility),
                new XElement(TaskXml.Ns + "RegistrationInfo",
                    TaskXml.Element("Description", RegistrationInfo.Description),
                    TaskXml.Element("Author", RegistrationInfo.Author)),
                new XElement(TaskXml.Ns + "Triggers", triggers.Items.Select(trigger => trigger.ToXml())),
                new XElement(TaskXml.Ns + "Settings",
                    TaskXml.Element("Enabled", Settings.Enabled),
                    TaskXml.Element("Hidden", Settings.Hidden),
                    TaskXml.Element("ExecutionTimeLimit", Settings.ExecutionTimeLimit),
                    TaskXml.Element("RunOnlyIfIdle", Settings.RunOnlyIfIdle),
                    new XElement(TaskXml.Ns + "IdleSettings",
                        TaskXml.Element("Duration", Settings.IdleSettings.IdleDuration))),
                new XElement(TaskXml.Ns + "Actions", actions.Items.Select(action => action.ToXml())));
        }

        internal static TaskDefinition FromXml(XElement task)
        {
            TaskDefinition definition = new TaskDefinition();
            string version = (string)task.Attribute("version");
            if (version != null)
                definition.Settings.Compatibility = (_TASK_COMPATIBILITY)int.Parse(version.Substring(version.IndexOf('.') + 1));

            XElement info = task.Element(TaskXml.Ns + "RegistrationInfo");
            definition.RegistrationInfo.Description = TaskXml.Text(info, "Description");
            definition.RegistrationInfo.Author = TaskXml.Text(info, "Author");

            XElement settings = task.Element(TaskXml.Ns + "Settings");
            definition.Settings.Enabled = (bool?)settings?.Element(TaskXml.Ns + "Enabled") ?? true;
            definition.Settings.Hidden = (bool?)settings?.Element(TaskXml.Ns + "Hidden") ?? false;
            definition.Settings.ExecutionTimeLimit = TaskXml.Text(settings, "ExecutionTimeLimit");
            definition.Settings.RunOnlyIfIdle = (bool?)settings?.Element(TaskXml.Ns + "RunOnlyIfIdle") ?? false;
            definition.Settings.IdleSettings.IdleDuration = TaskXml.Text(settings?.Element(TaskXml.Ns + "IdleSettings"), "Duration");

            foreach (XElement trigger in task.Element(TaskXml.Ns + "Triggers")?.Elements() ?? Enumerable.Empty<XElement>())
                definition.triggers.Items.Add(Trigger.FromXml(trigger));
            foreach (XElement action in task.Element(TaskXml.Ns + "Actions")?.Elements() ?? Enumerable.Empty<XElement>())
                definition.actions.Items.Add(TaskAction.FromXml(action));
            return definition;
        }
    }

    internal sealed class RegistrationInfo : IRegistrationInfo
    {
        public string Description { get; set; }
        public string Author { get; set; }
    }

    /// <summary>A new task's settings start at the Task Scheduler's defaults.</summary>
    internal sealed class TaskSettings : ITaskSettings
    {
        public bool Enabled { get; set; } = true;
        public bool Hidden { get; set; }
        public _TASK_COMPATIBILITY Compatibility { get; set; } = _TASK_COMPATIBILITY.TASK_COMPATIBILITY_V2;
        public string ExecutionTimeLimit { get; set; } = "PT72H";
        public bool RunOnlyIfIdle { get; set; }
        public IIdleSettings IdleSettings { get; } = new IdleSettings();
    }

    internal sealed class IdleSettings : IIdleSettings
    {
        public string IdleDuration { get; set; } = "PT10M";
    }

    internal sealed class TriggerCollection : ITriggerCollection
    {
        internal readonly List<Trigger> Items = new List<Trigger>();

        public int Count => Items.Count;
        public ITrigger this[int index] => TaskXml.At(Items, index);

        public ITrigger Create(_TASK_TRIGGER_TYPE2 type)
        {
            Trigger trigger = new Trigger(type);
            Items.Add(trigger);
            return trigger;
        }
    }

    internal sealed class Trigger : ITrigger
    {
        // The element each trigger type is kept as. The calendar types differ by their schedule
        // element, which is written empty: intervals and days are not part of this stand-in.
        private static readonly Dictionary<_TASK_TRIGGER_TYPE2, string> Elements = new Dictionary<_TASK_TRIGGER_TYPE2, string>
        {
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_EVENT, "EventTrigger" },
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_TIME, "TimeTrigger" },
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_DAILY, "CalendarTrigger/ScheduleByDay" },
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_WEEKLY, "CalendarTrigger/ScheduleByWeek" },
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_MONTHLY, "CalendarTrigger/ScheduleByMonth" },
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_MONTHLYDOW, "CalendarTrigger/ScheduleByMonthDayOfWeek" },
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_IDLE, "IdleTrigger" },
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_REGISTRATION, "RegistrationTrigger" },
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_BOOT, "BootTrigger" },
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_LOGON, "LogonTrigger" },
            { _TASK_TRIGGER_TYPE2.TASK_TRIGGER_SESSION_STATE_CHANGE, "SessionStateChangeTrigger" },
        };

        internal Trigger(_TASK_TRIGGER_TYPE2 type)
        {
            if (!Elements.ContainsKey(type))
                throw new NotSupportedException("The trigger type " + type + " is not supported.");
            Type = type;
        }

        public _TASK_TRIGGER_TYPE2 Type { get; }
        public bool Enabled { get; set; } = true;
        public string StartBoundary { get; set; }
        public string EndBoundary { get; set; }

        internal XElement ToXml()
        {
            string[] names = Elements[Type].Split('/');
            return new XElement(TaskXml.Ns + names[0],
                TaskXml.Element("StartBoundary", StartBoundary),
                TaskXml.Element("EndBoundary", EndBoundary),
                TaskXml.Element("Enabled", Enabled),
                names.Length > 1 ? new XElement(TaskXml.Ns + names[1]) : null);
        }

        internal static Trigger FromXml(XElement element)
        {
            string name = element.Name.LocalName;
            XElement schedule = element.Elements().FirstOrDefault(child => child.Name.LocalName.StartsWith("ScheduleBy"));
            if (schedule != null)
                name += "/" + schedule.Name.LocalName;
            if (!Elements.ContainsValue(name))
                throw new NotSupportedException("The trigger " + name + " is not supported.");
            return new Trigger(Elements.First(pair => pair.Value == name).Key)
            {
                StartBoundary = TaskXml.Text(element, "StartBoundary"),
                EndBoundary = TaskXml.Text(element, "EndBoundary"),
                Enabled = (bool?)element.Element(TaskXml.Ns + "Enabled") ?? true,
            };
        }
    }

    internal sealed class ActionCollection : IActionCollection
    {
        internal readonly List<TaskAction> Items = new List<TaskAction>();

        public int Count => Items.Count;
        public IAction this[int index] => TaskXml.At(Items, index);

        public IAction Create(_TASK_ACTION_TYPE type)
        {
            TaskAction action;
            switch (type)
            {
                case _TASK_ACTION_TYPE.TASK_ACTION_EXEC: action = new ExecAction(); break;
                case _TASK_ACTION_TYPE.TASK_ACTION_SEND_EMAIL: action = new EmailAction(); break;
                case _TASK_ACTION_TYPE.TASK_ACTION_SHOW_MESSAGE: action = new ShowMessageAction(); break;
                default: throw new NotSupportedException("The action type " + type + " is not supported.");
            }
            Items.Add(action);
            return action;
        }
    }

    internal abstract class TaskAction : IAction
    {
        public abstract _TASK_ACTION_TYPE Type { get; }
        internal abstract XElement ToXml();

        internal static TaskAction FromXml(XElement element)
        {
            switch (element.Name.LocalName)
            {
                case "Exec":
                    return new ExecAction
                    {
                        Path = TaskXml.Text(element, "Command"),
                        Arguments = TaskXml.Text(element, "Arguments"),
                    };
                case "SendEmail":
                    return new EmailAction
                    {
                        Server = TaskXml.Text(element, "Server"),
                        Subject = TaskXml.Text(element, "Subject"),
                        To = TaskXml.Text(element, "To"),
                        From = TaskXml.Text(element, "From"),
                        Body = TaskXml.Text(element, "Body"),
                    };
                case "ShowMessage":
                    return new ShowMessageAction
                    {
                        Title = TaskXml.Text(element, "Title"),
                        MessageBody = TaskXml.Text(element, "Body"),
                    };
                default:
                    throw new NotSupportedException("The action " + element.Name.LocalName + " is not supported.");
            }
        }
    }

    internal sealed class ExecAction : TaskAction, IExecAction
    {
        public override _TASK_ACTION_TYPE Type => _TASK_ACTION_TYPE.TASK_ACTION_EXEC;
        public string Path { get; set; }
        public string Arguments { get; set; }

        internal override XElement ToXml()
        {
            return new XElement(TaskXml.Ns + "Exec",
                TaskXml.Element("Command", Path),
                TaskXml.Element("Arguments", Arguments));
        }
    }

    internal sealed class EmailAction : TaskAction, IEmailAction
    {
        public override _TASK_ACTION_TYPE Type => _TASK_ACTION_TYPE.TASK_ACTION_SEND_EMAIL;
        public string Server { get; set; }
        public string From { get; set; }
        public string To { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }

        internal override XElement ToXml()
        {
            return new XElement(TaskXml.Ns + "SendEmail",
                TaskXml.Element("Server", Server),
                TaskXml.Element("Subject", Subject),
                TaskXml.Element("To", To),
                TaskXml.Element("From", From),
                TaskXml.Element("Body", Body));
        }
    }

    internal sealed class ShowMessageAction : TaskAction, IShowMessageAction
    {
        public override _TASK_ACTION_TYPE Type => _TASK_ACTION_TYPE.TASK_ACTION_SHOW_MESSAGE;
        public string Title { get; set; }
        public string MessageBody { get; set; }

        internal override XElement ToXml()
        {
            return new XElement(TaskXml.Ns + "ShowMessage",
                TaskXml.Element("Title", Title),
                TaskXml.Element("Body", MessageBody));
        }
    }

    internal static class TaskXml
    {
        internal static readonly XNamespace Ns = "http://schemas.microsoft.com/windows/2004/02/mit/task";

        /// <summary>An element holding the value, or null (which XElement skips) when the value is null.</summary>
        internal static XElement Element(string name, object value)
        {
            return value == null ? null : new XElement(Ns + name, value);
        }

        /// <summary>The text of the named child, or null when the parent or the child is missing.</summary>
        internal static string Text(XElement parent, string name)
        {
            return (string)parent?.Element(Ns + name);
        }

        /// <summary>The item at a 1-based index, as COM collections count.</summary>
        internal static T At<T>(List<T> items, int index)
        {
            if (index < 1 || index > items.Count)
                throw new ArgumentOutOfRangeException(nameof(index), index, "The index is 1-based.");
            return items[index - 1];
        }
    }
}
