// Stands in for the Windows Task Scheduler 2.0 COM API (taskschd) for this program's tests and
// tries. Each task is a file "<name>.xml" (XmlSerializer) in its folder's directory: for "\" the
// one named by the environment variable TASKSCHEDULER_DIR, else <LocalApplicationData>/
// TaskScheduler; for "\A\B" its subdirectory A/B. Nothing is cached.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

namespace TaskScheduler
{
    [Guid("0F87369F-A4E5-4CFC-BD3E-73E6154572DD")]
    public class TaskSchedulerClass : ITaskService
    {
        public void Connect(object serverName, object user, object domain, object password)
        {
        }

        public ITaskDefinition NewTask(uint flags) => new TaskDef();

        /// <summary>Creates the root when missing; any other folder must exist.</summary>
        public ITaskFolder GetFolder(string path)
        {
            string dir = Environment.GetEnvironmentVariable("TASKSCHEDULER_DIR");
            if (string.IsNullOrEmpty(dir))
                dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TaskScheduler");
            Directory.CreateDirectory(dir);
            string sub = path.Trim('\\');
            dir = Path.Combine(dir, sub.Replace('\\', Path.DirectorySeparatorChar));
            if (!Directory.Exists(dir))
                throw new FileNotFoundException("The task folder " + path + " does not exist.", dir);
            return new TaskFolder { Dir = dir, Prefix = sub == "" ? "\\" : "\\" + sub + "\\" };
        }
    }

    internal sealed class TaskFolder : ITaskFolder
    {
        private static readonly XmlSerializer Xml = new XmlSerializer(typeof(TaskDef));
        internal string Dir, Prefix;

        /// <summary>Hidden tasks are listed only with flag 1 (TASK_ENUM_HIDDEN).</summary>
        public IRegisteredTaskCollection GetTasks(int flags)
        {
            RegisteredTasks tasks = new RegisteredTasks();
            tasks.AddRange(Directory.GetFiles(Dir, "*.xml").OrderBy(file => file, StringComparer.OrdinalIgnoreCase)
                .Select(Load).Where(task => (flags & 1) != 0 || !((TaskDef)task.Definition).Hidden));
            return tasks;
        }

        /// <summary>Any flags act as 6, create or replace; the logon arguments are not kept.</summary>
        public IRegisteredTask RegisterTaskDefinition(string path, ITaskDefinition definition, int flags,
            object userId, object password, _TASK_LOGON_TYPE logonType, object sddl)
        {
            string file = Path.Combine(Dir, path + ".xml");
            MemoryStream buffer = new MemoryStream(); // a failure keeps the old file
            Xml.Serialize(buffer, (TaskDef)definition);
            File.WriteAllBytes(file, buffer.ToArray());
            return Load(file);
        }

        public void DeleteTask(string name, int flags)
        {
            string file = Path.Combine(Dir, name + ".xml");
            if (!File.Exists(file))
                throw new FileNotFoundException("The task " + name + " does not exist.", file);
            File.Delete(file);
        }

        private IRegisteredTask Load(string file)
        {
            string name = Path.GetFileNameWithoutExtension(file);
            using (FileStream stream = File.OpenRead(file))
                return new RegisteredTask { Name = name, Path = Prefix + name, Definition = (TaskDef)Xml.Deserialize(stream) };
        }
    }

    internal sealed class RegisteredTask : IRegisteredTask
    {
        public string Name { get; set; }
        public string Path { get; set; }
        public ITaskDefinition Definition { get; set; }
    }

    internal sealed class RegisteredTasks : List<IRegisteredTask>, IRegisteredTaskCollection
    {
        IRegisteredTask IRegisteredTaskCollection.this[object index] => this[Convert.ToInt32(index) - 1];
    }

    /// <summary>Also its own registration info and settings; public for XmlSerializer.</summary>
    public class TaskDef : ITaskDefinition, IRegistrationInfo, ITaskSettings, IIdleSettings
    {
        public string Description { get; set; }
        public string Author { get; set; }
        public bool Enabled { get; set; }
        public bool Hidden { get; set; }
        public _TASK_COMPATIBILITY Compatibility { get; set; }
        public string ExecutionTimeLimit { get; set; }
        public bool RunOnlyIfIdle { get; set; }
        public string IdleDuration { get; set; }
        public TaskTriggers Triggers = new TaskTriggers();
        public TaskActions Actions = new TaskActions();

        IRegistrationInfo ITaskDefinition.RegistrationInfo => this;
        ITaskSettings ITaskDefinition.Settings => this;
        IIdleSettings ITaskSettings.IdleSettings => this;
        ITriggerCollection ITaskDefinition.Triggers => Triggers;
        IActionCollection ITaskDefinition.Actions => Actions;
    }

    public class TaskTriggers : List<TaskTrigger>, ITriggerCollection
    {
        ITrigger ITriggerCollection.this[int index] => this[index - 1];

        public ITrigger Create(_TASK_TRIGGER_TYPE2 type)
        {
            TaskTrigger trigger = new TaskTrigger { Type = type };
            Add(trigger);
            return trigger;
        }
    }

    public class TaskTrigger : ITrigger
    {
        public _TASK_TRIGGER_TYPE2 Type { get; set; }
        public bool Enabled { get; set; }
        public string StartBoundary { get; set; }
        public string EndBoundary { get; set; }
    }

    public class TaskActions : List<TaskAction>, IActionCollection
    {
        IAction IActionCollection.this[int index] => this[index - 1];

        public IAction Create(_TASK_ACTION_TYPE type)
        {
            TaskAction action = new TaskAction { Type = type };
            Add(action);
            return action;
        }
    }

    /// <summary>Serves every action type; Type says which fields apply.</summary>
    public class TaskAction : IExecAction, IEmailAction, IShowMessageAction
    {
        public _TASK_ACTION_TYPE Type { get; set; }
        public string Path { get; set; }
        public string Arguments { get; set; }
        public string Server { get; set; }
        public string From { get; set; }
        public string To { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public string Title { get; set; }
        public string MessageBody { get; set; }
    }
}
