// Stands in for the Windows Task Scheduler 2.0 COM API (taskschd) for this program's tests and
// tries, on machines where that COM API is not available (under Mono, Marshal.GetTypeFromCLSID
// throws PlatformNotSupportedException). It has only the members the program calls, with the
// same names and Windows' numeric enum values (the 0 ones are the defaults of unset fields).
// TaskSchedulerClass.cs keeps the tasks on disk.
using System.Collections;

namespace TaskScheduler
{
    public enum _TASK_ACTION_TYPE
    {
        TASK_ACTION_EXEC = 0,
        TASK_ACTION_SEND_EMAIL = 6,
        TASK_ACTION_SHOW_MESSAGE = 7
    }

    public enum _TASK_COMPATIBILITY
    {
        TASK_COMPATIBILITY_AT = 0,
        TASK_COMPATIBILITY_V2 = 2
    }

    public enum _TASK_TRIGGER_TYPE2
    {
        TASK_TRIGGER_EVENT = 0,
        TASK_TRIGGER_DAILY = 2
    }

    public enum _TASK_LOGON_TYPE
    {
        TASK_LOGON_NONE = 0
    }

    public interface ITaskService
    {
        void Connect(object serverName, object user, object domain, object password);
        ITaskDefinition NewTask(uint flags);
        ITaskFolder GetFolder(string path);
    }

    public interface ITaskFolder
    {
        IRegisteredTaskCollection GetTasks(int flags);
        IRegisteredTask RegisterTaskDefinition(string path, ITaskDefinition definition, int flags,
            object userId, object password, _TASK_LOGON_TYPE logonType, object sddl);
        void DeleteTask(string name, int flags);
    }

    public interface ITaskDefinition
    {
        IRegistrationInfo RegistrationInfo { get; }
        ITaskSettings Settings { get; }
        ITriggerCollection Triggers { get; }
        IActionCollection Actions { get; }
    }

    public interface IRegistrationInfo
    {
        string Description { get; set; }
        string Author { get; set; }
    }

    public interface ITaskSettings
    {
        bool Enabled { get; set; }
        bool Hidden { get; set; }
        _TASK_COMPATIBILITY Compatibility { get; set; }
        /// <summary>An ISO 8601 duration such as "PT1H".</summary>
        string ExecutionTimeLimit { get; set; }
        bool RunOnlyIfIdle { get; set; }
        IIdleSettings IdleSettings { get; }
    }

    public interface IIdleSettings
    {
        /// <summary>An ISO 8601 duration such as "PT10M".</summary>
        string IdleDuration { get; set; }
    }

    /// <summary>The indexer is 1-based, as in COM.</summary>
    public interface ITriggerCollection
    {
        ITrigger this[int index] { get; }
        ITrigger Create(_TASK_TRIGGER_TYPE2 type);
    }

    public interface ITrigger
    {
        _TASK_TRIGGER_TYPE2 Type { get; }
        bool Enabled { get; set; }
        string StartBoundary { get; set; }
        string EndBoundary { get; set; }
    }

    /// <summary>The indexer is 1-based, as in COM.</summary>
    public interface IActionCollection
    {
        IAction this[int index] { get; }
        IAction Create(_TASK_ACTION_TYPE type);
    }

    public interface IAction
    {
        _TASK_ACTION_TYPE Type { get; }
    }

    public interface IExecAction : IAction
    {
        string Path { get; set; }
        string Arguments { get; set; }
    }

    public interface IEmailAction : IAction
    {
        string Server { get; set; }
        string From { get; set; }
        string To { get; set; }
        string Subject { get; set; }
        string Body { get; set; }
    }

    public interface IShowMessageAction : IAction
    {
        string Title { get; set; }
        string MessageBody { get; set; }
    }

    public interface IRegisteredTask
    {
        string Name { get; }
        /// <summary>The scheduler path, such as "\Name" or "\A\B\Name".</summary>
        string Path { get; }
        ITaskDefinition Definition { get; }
    }

    /// <summary>The indexer is 1-based, as in COM; enumerating yields IRegisteredTask.</summary>
    public interface IRegisteredTaskCollection : IEnumerable
    {
        int Count { get; }
        IRegisteredTask this[object index] { get; }
    }
}
