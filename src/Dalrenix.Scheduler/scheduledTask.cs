using System;
using Microsoft.VisualBasic.CompilerServices;
using System.Reflection;
using System.Xml;
using TaskScheduler;
namespace Dalrenix
{
	/// <summary>
	/// StandardModule makes this class behave as a Visual Basic module, whose members are reachable
	/// without qualification from Visual Basic code.
	/// </summary>
	[StandardModule()]
	sealed class Enums
	{
		/// <summary>
		/// The values are bit flags in the scheduler's creation-flag layout and can be combined.
		/// CreateOrUpdate equals CreateOnly | UpdateOnly.
		/// </summary>
		public enum CreateType
		{
			/// <summary>
			///Checks that the task's definition is syntactically and semantically valid, but does not register the task. If entire 	definition is valid, returns a IRegisteredTask object that represents the task; otherwise, an error is returned.Specify TASK_VALIDATE_ONLY to validate a task before you register a task or to validate a modified version of an existing task.Do not specify this flag when you call the SchTaskRegister application programming interface (API) function.
			///</summary>
			ValidateOnly = 0x1,
		///<summary>
		///Registers a new task.
		///</summary>
			CreateOnly = 0x2,
		///<summary>
		///Updates the existing task.Note: Security configuration of a current task will remain constant during update process.Additionally, if any triggers are defined in the new definition, they will replace all the triggers in the existing task with new triggers.
		///</summary>
			UpdateOnly = 0x4,
		///<summary>
		///Registers a task. If a task already exists with the same name, the existing task is replaced. This is equivalent to TASK_CREATE | TASK_UPDATE.
		///</summary>
			CreateOrUpdate = 0x6,
		///<summary>
		///Registers a disabled task.
		///</summary>
			DisableTask = 0x8,
		///<summary>
		///Registers the task without creating a trigger. This flag is only valid when a security descriptor is supplied.
		///</summary>
			CreateButIgnoreTrigger = 0x14
		}
	}
}

namespace Dalrenix
{
	/// <summary>
	///This object represents the action a task performs: running a program, sending an e-mail or showing a message.
	/// </summary>
	///<remarks>
	///The e-mail and message actions are deprecated on recent versions of Windows.
	///</remarks>
	public class Action
	{
		#region Private Members

		/// <summary>
		/// Which of these fields are read depends on ActionType. Exec uses the path and arguments,
		/// e-mail uses the five Email fields, and show-message uses the two Message fields.
		/// </summary>
		private _TASK_ACTION_TYPE m_ActionType;
		private string m_ExecutableProgramPath;
		private string m_ExecutableArguments;
		private string m_EmailFrom;
		private string m_EmailTo;
		private string m_EmailServer;
		private string m_EmailSubject;
		private string m_EmailBody;
		private string m_MessageTitle;
		private string m_MessageBody;

		#endregion

		#region " Public Members"

		/// <summary> 
		/// Set this to specify which type of action this is 
		/// </summary>
		public _TASK_ACTION_TYPE ActionType {
			get {
				return m_ActionType;
			}
			set {
				m_ActionType = value;
			}
		}

		/// <summary> 
		/// enter the Path of the batch file you want to execute here 
		/// </summary>
		public string ExecutableProgramPath {
			get {
				return m_ExecutableProgramPath;
			}
			set {
				m_ExecutableProgramPath = value;
			}
		}

		/// <summary> 
		/// enter any arguments associated with the executable program's commandline here. 
		/// </summary>
		public string ExecutableArguments {
			get {
				return m_ExecutableArguments;
			}
			set {
				m_ExecutableArguments = value;
			}
		}

		/// <summary> 
		/// sets who(m_EmailFrom) the email is sent from 
		/// </summary>
		public string EmailFrom {
			get {
				return m_EmailFrom;
			}
			set {
				m_EmailFrom = value;
			}
		}

		/// <summary> 
		/// sets who(m_EmailTo) the email is sent to 
		/// </summary>
		public string EmailTo {
			get {
				return m_EmailTo;
			}
			set {
				m_EmailTo = value;
			}
		}

		/// <summary> 
		/// sets which email server (m_EmailServer) the email will be sent through. 
		/// </summary>
		public string EmailServer {
			get {
				return m_EmailServer;
			}
			set {
				m_EmailServer = value;
			}
		}

		/// <summary> 
		/// sets the email subject 
		/// </summary>
		public string EmailSubject {
			get {
				return m_EmailSubject;
			}
			set {
				m_EmailSubject = value;
			}
		}

		/// <summary> 
		/// sets the email body 
		/// </summary>
		public string EmailBody {
			get {
				return m_EmailBody;
			}
			set {
				m_EmailBody = value;
			}
		}

		/// <summary> 
		/// sets the informative message dialog box's title 
		/// </summary>
		public string MessageTitle {
			get {
				return m_MessageTitle;
			}
			set {
				m_MessageTitle = value;
			}
		}

		/// <summary> 
		/// sets the informative message dialog box's body 
		/// </summary>
		public string MessageBody {
			get {
				return m_MessageBody;
			}
			set {
				m_MessageBody = value;
			}
		}

		#endregion

        public Action()
        {

        }

	}
	/// <summary>
	///This object represents a combination of triggers that can initiate a set of actions.
	/// </summary>
	public class ScheduledTask
	{
		#region Private Members

		/// <summary>
		/// Unset fields keep their defaults of null, false and 0. An ExecutionTimeLimitInMinutes of
		/// 0 therefore means no limit is sent.
		/// </summary>
		private string m_FolderLocation;
		private string m_Name;
		private string m_Description;
		private string m_DomainUser;
		private string m_DomainPassword;
		private bool m_IsEnabled;
		private bool m_IsHidden;
		private _TASK_COMPATIBILITY m_Compatibility;
		private int m_ExecutionTimeLimitInMinutes;
		private bool m_RunOnlyIfIdle;
		private int m_IdleDurationInMinutes;
		private Trigger m_Trigger;
		private Action m_Action;
		#endregion

		#region Public Members
		/// <summary> 
		/// Gets or sets the folder to save the task to.
		/// </summary>
		/// <value> location like : \PathLocation</value> 
		/// <returns>returns the folder where the trigger should be saved</returns> 
		public string FolderLocation {
			get {
				return m_FolderLocation;
			}
			set {
				m_FolderLocation = value;
			}
        }

        /// <summary> 
		/// Gets or sets the name of the task.
		/// </summary>
		/// <value>Microsoft Outlook Update</value>
		/// <returns>returns the name of the task</returns> 
        public string Name {
			get {
				return m_Name;
			}
			set {
				m_Name = value;
			}
		}

		/// <summary> 
		/// Gets or sets the description of task.
		/// </summary>
		/// <value> This task checks for Microsoft Outlook Updates</value> 
		/// <returns>Returns the description of the task</returns> 
		public string Description {
			get {
				return m_Description;
			}
			set {
				m_Description = value;
			}
		}

		/// <summary> 
		/// Gets or sets user domain
		/// </summary>
		/// <returns>returns the user domain</returns> 
		public string DomainUser {
			get {
				return m_DomainUser;
			}
			set {
				m_DomainUser = value;
			}
		}

		/// <summary> 
		/// Gets or sets domain password.
		/// </summary>
		/// <returns>return the user domain password</returns>
		public string DomainPassword {
			get {
				return m_DomainPassword;
			}
			set {
				m_DomainPassword = value;
			}
		}
        
        /// <summary>
		///Gets or sets whether the task can be run
		/// </summary>
		/// <value>true</value>
		public bool IsEnabled
		{
			get { return m_IsEnabled; }
			set { m_IsEnabled = value; }
		}
        
        /// <summary>
		///Gets or sets whether the task will be visible in the UI
		/// </summary>
		/// <value>false</value>
		public bool IsHidden
		{
			get { return m_IsHidden; }
			set { m_IsHidden = value; }
		}

		/// <summary>
		/// Gets or sets the minimum version of the Task Scheduler required to run this task on the computer.
		/// </summary>
		/// <value>TASK_COMPATIBILITY_V2</value>
		public _TASK_COMPATIBILITY Compatibility {
			get {
				return m_Compatibility;
			}
			set {
				m_Compatibility = value;
			}
		}

		/// <summary>
		/// Gets or sets the maximum amount of time allowed to complete the task. 
		/// If the task is not completed in this amount of time, the Task Scheduler will terminate it. 
		/// A value of 0 will disable this setting. The maximum value is in minutes
		/// </summary>
		/// <value>60 minutes</value>
		public int ExecutionTimeLimitInMinutes {
			get {
				return m_ExecutionTimeLimitInMinutes;
			}
			set {
				m_ExecutionTimeLimitInMinutes = value;
			}
		}
        
        /// <summary>
		///Gets or sets whether to start the task only if the computer is idle for a specific duration.
		/// </summary>
		public bool RunOnlyIfIdle
		{
			get { return m_RunOnlyIfIdle; }
			set { m_RunOnlyIfIdle = value; }
		}
        
        /// <summary>
		///Gets or sets the amount of time, in minutes, the computer must be idle in order to run the task
		/// </summary>
		/// <value>5 minutes</value>
		public int IdleDurationInMinutes
		{
			get { return m_IdleDurationInMinutes; }
			set { m_IdleDurationInMinutes = value; }
		}

        /// <summary>
		///Gets or sets the Trigger -> sets when the action will be fired
		/// </summary>
		public Trigger Trigger
		{
			get { return m_Trigger; }
			set { m_Trigger = value; }
		}

		/// <summary>
		///Gets or sets the Action -> sets what action to take
		/// </summary>
		public Action Action
		{
			get { return m_Action; }
			set { m_Action = value; }
		}

        /// <summary>
		///Returns the ExecutionTimeLimit as a ISO 8601 formatted string
		/// </summary>
		public string ExecutionTimeLimit
		{
			// XmlConvert writes an ISO 8601 duration, so 60 minutes becomes "PT1H" and 90 minutes
			// becomes "PT1H30M".
			get { return XmlConvert.ToString(TimeSpan.FromMinutes(ExecutionTimeLimitInMinutes)); }
		}
        
        /// <summary>
		///Returns the IdleDuration as a ISO 8601 formatted string
		/// </summary>
		public string IdleDuration
		{
			// With the same conversion, 5 minutes becomes "PT5M".
			get { return XmlConvert.ToString(TimeSpan.FromMinutes(IdleDurationInMinutes)); }
		}


		#endregion

        #region Constructors

        public ScheduledTask()
        {
        }

        #endregion
    }

	public class ScheduledTsk
	{

        /// <summary>
        /// Configure la tache planifiée
        /// </summary>
		public static void AgrPrg(string NomTsk, string DscTsk, string DomUsr, string DomPsw, DateTime StmStart, string MsgBdy, string MsgTit, string Prg, string PrgPmt)
		{
            // Objet de tâche planifiée
            ScheduledTask st = new ScheduledTask();
			// A single backslash is the root folder of the Task Scheduler library.
			st.FolderLocation = @"\"; 
			st.Name = NomTsk;
			st.Description = DscTsk;
			st.DomainUser = DomUsr;
			st.DomainPassword = DomPsw;
			st.IsHidden = false;
			st.Compatibility = _TASK_COMPATIBILITY.TASK_COMPATIBILITY_V2;
			// Sixty minutes is sent as "PT1H" through ExecutionTimeLimit.
			st.ExecutionTimeLimitInMinutes = 60;
			st.RunOnlyIfIdle = false;
			st.IsEnabled = true;

            // Trigger: daily, starting at StmStart
            Trigger trigger = new Trigger();
            trigger.TriggerType = _TASK_TRIGGER_TYPE2.TASK_TRIGGER_DAILY;
            trigger.IsEnabled = true;
            trigger.StartBoundaryDate = StmStart;
            // The daily trigger stops fifty years after its first run. A start on 29 February ends
            // on 28 February when the target year is not a leap year. AddYears throws if the
            // result would pass year 9999.
            trigger.EndBoundaryDate = trigger.StartBoundaryDate.AddYears(50);

            st.Trigger = trigger;
            
			// Action
            Action action = new Action();
            // Only the exec fields are read for this action type. The message title and body are
            // copied but not sent to the scheduler.
            action.ActionType = _TASK_ACTION_TYPE.TASK_ACTION_EXEC;
            action.MessageBody = MsgBdy;
            action.MessageTitle = MsgTit;
            action.ExecutableProgramPath = Prg;
            action.ExecutableArguments = PrgPmt;
            st.Action = action;

			// create new task based on settings
			Tasks.CreateUpdateTask(st);
		}
	}
    
	/// <summary>
	/// This is the central interface for managing tasks.
	/// </summary>
	public sealed class Tasks
	{
		/// <summary>
		/// The private constructor stops instances from being created; all members are static.
		/// </summary>
		private Tasks()
		{
		}

		/// <summary>
		/// Creates the Task Service Conncection.
		/// </summary>
		/// <returns>ITaskService Object.</returns>
		public static ITaskService TaskService()
		{
			// Each call creates a fresh Task Scheduler service object of the class
			// TaskSchedulerClass and connects it. Nothing is cached, so every public method here
			// opens its own connection, and CreateUpdateTask opens two.
			ITaskService taskService = new TaskSchedulerClass();
			// Passing Missing.Value for all four arguments connects to the local computer under
			// the current user's credentials.
			taskService.Connect(Missing.Value, Missing.Value, Missing.Value, Missing.Value);
			return taskService;
		}

		/// <summary>
		/// Gets a list of registered tasks in a specified location
		/// </summary>
		/// <param name="taskFolderPath"></param>
		/// <param name="includeHidden"></param>
		/// <returns></returns>
		public static IRegisteredTaskCollection GetAll(string taskFolderPath, bool includeHidden)
		{
			int includeHiddenFlag = 0;
			if (includeHidden) {
				includeHiddenFlag = 1;
			}

			// GetTasks takes a flag word, where 1 adds hidden tasks and 0 returns only visible
			// ones. GetFolder throws if the path does not exist.
			return TaskService().GetFolder(taskFolderPath).GetTasks(includeHiddenFlag);
		}

		/// <summary>
		/// Creates a new or updates a task
		/// </summary>
		/// <param name="scheduledTask"></param>
		/// <returns></returns>
		public static bool CreateUpdateTask(ScheduledTask scheduledTask)
		{
			try {
				// NewTask takes a flag word and is given 0. The definition is built in memory and
				// is only stored by the RegisterTaskDefinition call below.
				ITaskDefinition newTask = TaskService().NewTask(0);
                newTask.RegistrationInfo.Description = scheduledTask.Description;
                // The account name is recorded as the task's author only; it does not choose the
                // account the task runs under.
                newTask.RegistrationInfo.Author = scheduledTask.DomainUser;

                newTask.Settings.Enabled = scheduledTask.IsEnabled;
				newTask.Settings.Hidden = scheduledTask.IsHidden;

                newTask.Settings.Compatibility = scheduledTask.Compatibility;
                
                // Zero leaves the scheduler's own default limit in place rather than sending a
                // zero-length duration.
                if (scheduledTask.ExecutionTimeLimitInMinutes != 0) {
					newTask.Settings.ExecutionTimeLimit = scheduledTask.ExecutionTimeLimit;
				}

                newTask.Settings.RunOnlyIfIdle = scheduledTask.RunOnlyIfIdle;
				// The idle duration is only sent when RunOnlyIfIdle is true, so
				// IdleDurationInMinutes is ignored otherwise.
				if (scheduledTask.RunOnlyIfIdle) {
					newTask.Settings.IdleSettings.IdleDuration = scheduledTask.IdleDuration;
				}
                
                
                // Trigger and Action must be set before this call. A null for either throws here
                // and ends in the catch, which returns false.
                ITrigger newTrigger = newTask.Triggers.Create(scheduledTask.Trigger.TriggerType);
                newTrigger.Enabled = scheduledTask.Trigger.IsEnabled;
                newTrigger.StartBoundary = scheduledTask.Trigger.StartBoundary;
                newTrigger.EndBoundary = scheduledTask.Trigger.EndBoundary;

                IAction newAction = newTask.Actions.Create(scheduledTask.Action.ActionType);
                // Only the fields that match the created action type are copied. An action type
                // not listed here is registered with none of its properties set.
                switch (newAction.Type) {
					case _TASK_ACTION_TYPE.TASK_ACTION_EXEC:
						IExecAction execAction = (IExecAction)newAction;
                        execAction.Path = scheduledTask.Action.ExecutableProgramPath;
						execAction.Arguments = scheduledTask.Action.ExecutableArguments;
						break;
					case _TASK_ACTION_TYPE.TASK_ACTION_SEND_EMAIL:
						IEmailAction emailAction = (IEmailAction)newAction;
                        emailAction.Server = scheduledTask.Action.EmailServer;
						emailAction.From = scheduledTask.Action.EmailFrom;
						emailAction.To = scheduledTask.Action.EmailTo;
						emailAction.Subject = scheduledTask.Action.EmailSubject;
						emailAction.Body = scheduledTask.Action.EmailBody;
						break;
					case _TASK_ACTION_TYPE.TASK_ACTION_SHOW_MESSAGE:
						IShowMessageAction messageAction = (IShowMessageAction)newAction;
						messageAction.Title = scheduledTask.Action.MessageTitle;
						messageAction.MessageBody = scheduledTask.Action.MessageBody;
						break;
				}


                // CreateOrUpdate (2 | 4 = 6) replaces any task already registered under the same
                // name in this folder. The user and password passed here are null and the logon
                // type is TASK_LOGON_NONE, so DomainUser only reaches the task as its Author and
                // DomainPassword is never sent.
                TaskService().GetFolder(scheduledTask.FolderLocation).RegisterTaskDefinition(scheduledTask.Name, newTask, (int)Enums.CreateType.CreateOrUpdate, null, null, _TASK_LOGON_TYPE.TASK_LOGON_NONE, null);
                return true;
			}
			catch (Exception) {
				// Any exception is swallowed, including a failed connect, a missing folder, a null
				// Trigger or Action, or a rejected registration, and the method returns false
				// instead of throwing.
				return false;
			}
		}

		/// <summary>
		/// Delete a task
		/// </summary>
		/// <param name="taskFolderPath"></param>
		/// <param name="taskName"></param>
		/// <returns></returns>
		public static bool DeleteTask(string taskFolderPath, string taskName)
		{
			try {
				// The second argument is a flag word and is passed as 0.
				TaskService().GetFolder(taskFolderPath).DeleteTask(taskName, 0);
				return true;
			}
			catch (Exception) {
				return false;
			}
		}
    }

	/// <summary>
	/// This object describes the trigger associated with the task.
	/// </summary>
	public class Trigger
	{
		#region Private Members

		/// <summary>
		/// These values are only sent to the scheduler through the formatted StartBoundary and
		/// EndBoundary strings and the trigger type.
		/// </summary>
		private _TASK_TRIGGER_TYPE2 m_TriggerType;
		private bool m_IsEnabled;
		private DateTime m_StartBoundaryDate;
		private DateTime m_EndBoundaryDate;

		#endregion

		#region Public Members


		/// <summary>
		///Gets or sets the type of the trigger
		/// </summary>
		public _TASK_TRIGGER_TYPE2 TriggerType {
			get {
				return m_TriggerType;
			}
			set {
				m_TriggerType = value;
			}
		}

		/// <summary>
		///Gets or sets whether the trigger is enabled
		/// </summary>
		public bool IsEnabled {
			get {
				return m_IsEnabled;
			}
			set {
				m_IsEnabled = value;
			}
		}

		/// <summary>
		///Gets or sets the start date and time for the trigger
		/// </summary>
		public DateTime StartBoundaryDate {
			get {
				return m_StartBoundaryDate;
			}
			set {
				m_StartBoundaryDate = value;
			}
		}

		/// <summary>
		///Gets or sets the end date and time for the trigger
		/// </summary>
		public DateTime EndBoundaryDate {
			get {
				return m_EndBoundaryDate;
			}
			set {
				m_EndBoundaryDate = value;
			}
		}

		/// <summary>
		///Returns the formated StartBoundary for the trigger
		/// </summary>
		public string StartBoundary {
			get {
				// The pattern carries no offset or "Z", so the scheduler reads the boundary as
				// local time on the machine. DateTime.Kind is ignored.
				return StartBoundaryDate.ToString("yyyy-MM-ddTHH:mm:ss");
			}
		}

		/// <summary>
		///Returns the formated EndBoundary for the trigger
		/// </summary>
		public string EndBoundary {
			get {
				return EndBoundaryDate.ToString("yyyy-MM-ddTHH:mm:ss");
			}
		}
		#endregion
	}
}
