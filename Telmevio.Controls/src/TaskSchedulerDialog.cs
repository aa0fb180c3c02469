/*
 * Collects a task name, a trigger (daily at a time, or every N minutes from a start time for a
 * chosen span) and an account (SYSTEM or a named user), then registers a Windows scheduled task
 * through the Microsoft.Win32.TaskScheduler library. RefreshTextboxes builds the task name and
 * action label from the caption format strings, the product name and an optional configuration
 * name, and it runs from every caption setter and both constructors. On OK, btnOk_Click reads the
 * controls and passes them to CreateNewTask, which registers the definition or shows the error.
 * The dialog closes with DialogResult.OK only after a successful registration. ExecutableFullPath
 * and ExecutableArguments are read only at that point.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors;

using Microsoft.Win32.TaskScheduler;
using Telmevio.Common;

namespace Telmevio.Controls
{
    /// <summary>
    /// Dialog that registers a Windows scheduled task running ExecutableFullPath, either once a day
    /// or repeatedly at a minute interval. The task goes into a folder named after TaskProductName.
    /// Set ExecutableFullPath and TaskProductName before the user presses OK.
    /// </summary>
    public class TaskSchedulerDialog : XtraForm
    {
        #region Enums
        private enum DurationUnit
        {
            Minutes,
            Hours
        }
        /// <summary>
        /// Chooses how CreateNewTask shapes its single daily trigger: Daily sets only the start
        /// time, while MinutesInterval also sets a repetition interval and duration.
        /// </summary>
        private enum TriggerInterval
        {
            Daily,
            MinutesInterval
        }
        #endregion

        #region Attributes
        /// <summary>
        /// Backing field for TaskProductName; the value is used as the task author, inside the
        /// description, as the folder name, as the error box caption and as {0} in every caption.
        /// </summary>
        private string _taskProductName;

        private DevExpress.XtraEditors.GroupControl groupTask;
        private DevExpress.XtraEditors.TextEdit txtTaskName;
        private DevExpress.XtraEditors.LabelControl labelControl2;
        private DevExpress.XtraEditors.LabelControl labelControl1;
        private DevExpress.XtraEditors.GroupControl groupTrigger;
        private DevExpress.XtraEditors.TimeEdit timeDaily;
        private DevExpress.XtraEditors.CheckEdit checkInterval;
        private DevExpress.XtraEditors.LabelControl labelControl3;
        private DevExpress.XtraEditors.CheckEdit checkDaily;
        private DevExpress.XtraEditors.GroupControl groupAccount;
        private DevExpress.XtraEditors.CheckEdit checkAccountUser;
        private DevExpress.XtraEditors.CheckEdit checkAccountLocalSystem;
        private DevExpress.XtraEditors.SimpleButton btnCancel;
        private DevExpress.XtraEditors.SimpleButton btnOk;
        private DevExpress.XtraEditors.LabelControl labelAction;
        private DevExpress.XtraEditors.SpinEdit txtTimeInterval;
        private DevExpress.XtraEditors.TextEdit txtUserPassword;
        private DevExpress.XtraEditors.TextEdit txtUserName;
        private DevExpress.XtraEditors.LabelControl labelControl4;
        private DevExpress.XtraEditors.ComboBoxEdit comboDuration;
        private DevExpress.XtraEditors.TimeEdit timeRepetitionStart;
        #endregion

        #region Properties
        public string TaskProductName
        {
            get { return _taskProductName; }
            set
            {
                _taskProductName = value;
                // Each setter reformats the task name and the action label. Any name the user
                // typed is overwritten whenever one of these properties is set.
                RefreshTextboxes();
            }
        }
        /// <summary>
        /// Format string for the task name when no configuration is set; only {0} (the product
        /// name) is supplied, so a {1} here makes RefreshTextboxes throw a FormatException from
        /// this setter.
        /// </summary>
        public string CaptionAllConfigurationName
        {
            get { return _captionAllConfigurationName; }
            set
            {
                _captionAllConfigurationName = value;
                RefreshTextboxes();
            }
        }
        /// <summary>
        /// Format string for the action label when no configuration is set; like the name caption
        /// it gets only {0}.
        /// </summary>
        public string CaptionAllConfigurationLabel
        {
            get { return _captionAllConfigurationLabel; }
            set
            {
                _captionAllConfigurationLabel = value;
                RefreshTextboxes();
            }
        }
        /// <summary>
        /// Format string for the task name when a configuration is set; {0} is the product name and
        /// {1} the configuration name.
        /// </summary>
        public string CaptionOneConfigurationName
        {
            get { return _captionOneConfigurationName; }
            set
            {
                _captionOneConfigurationName = value;
                RefreshTextboxes();
            }
        }
        /// <summary>
        /// Format string for the action label when a configuration is set, with the same two
        /// arguments as the name caption.
        /// </summary>
        public string CaptionOneConfigurationLabel
        {
            get { return _captionOneConfigurationLabel; }
            set
            {
                _captionOneConfigurationLabel = value;
                RefreshTextboxes();
            }
        }
        /// <summary>
        /// Becomes the Path of the task's ExecAction; it is read only inside CreateNewTask, so it
        /// can be set at any time before OK.
        /// </summary>
        public string ExecutableFullPath { get; set; }
        /// <summary>
        /// Optional command line for the action; null or whitespace leaves the action without
        /// arguments.
        /// </summary>
        public string ExecutableArguments { get; set; }
        #endregion

        #region Constructors
        public TaskSchedulerDialog()
        {
            // Must run first, since every later step writes to controls that InitializeComponent
            // creates.
            InitializeComponent();

            // Fill durations
            comboDuration.Properties.Items.Clear();
            // The combo items are the dictionary keys themselves, so GetRepetitionDuration can
            // look up the selected text directly.
            foreach (string key in _durations.Keys)
                comboDuration.Properties.Items.Add(key);
            // The first duration listed is preselected.
            comboDuration.SelectedIndex = 0;

            // Refresh after durations are filled in.
            RefreshTextboxes();

            // Defaults are the minute interval and the local system account. The user fields
            // follow the account option from the start, so they open disabled.
            checkInterval.Checked = true;
            checkAccountLocalSystem.Checked = true;
            checkAccountUser_CheckedChanged(checkAccountUser, EventArgs.Empty);
        }
        /// <summary>
        /// A null or whitespace configurationName leaves the dialog identical to the default
        /// constructor, because RefreshTextboxes then picks the all-configurations captions.
        /// </summary>
        public TaskSchedulerDialog(string configurationName)
            : this()
        {
            // Set after the default constructor, so the texts are refreshed again to include the
            // configuration name.
            _configurationName = configurationName;
            RefreshTextboxes();
        }
        #endregion

        #region Events
        /// <summary>
        /// Collects the trigger mode, start time, duration, interval and credentials from the
        /// controls and hands them to CreateNewTask in one call.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Daily is the fallback; the interval radio, checked by default in the constructor,
            // overrides it.
            TriggerInterval interval = TriggerInterval.Daily;
            if (checkInterval.Checked)
                interval = TriggerInterval.MinutesInterval;

            // The daily time is used only when the daily option is checked. Otherwise the start
            // time comes from the repetition start editor, so only the visible option's value
            // reaches the trigger.
            DateTime dateStart = checkDaily.Checked ? timeDaily.Time : timeRepetitionStart.Time;

            // No account choice is passed. The user fields are cleared when the user radio is
            // unchecked, so an empty name selects SYSTEM, and a user account left with a blank
            // name also ends up as SYSTEM. The duration is passed even in Daily mode, where
            // CreateNewTask ignores it.
            bool success = CreateNewTask(
                                txtTaskName.Text,
                                _configurationName,
                                interval,
                                dateStart,
                                GetRepetitionDuration(),
                                Convert.ToInt32(txtTimeInterval.EditValue),
                                txtUserName.Text,
                                txtUserPassword.Text);
            // On failure the dialog stays open so the user can correct the input and retry.
            if (success)
            {
                DialogResult = DialogResult.OK;
                this.Close();
            }
        }
        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Cancel only closes the dialog; nothing is registered.
            DialogResult = DialogResult.Cancel;
            this.Close();
        }
        #endregion

        #region Methods

        /// <summary>
        /// Returns true once the definition is registered and false after an exception, which is
        /// shown to the user instead of being rethrown. The optional userId and password only
        /// matter when userId has non-whitespace text.
        /// </summary>
        private bool CreateNewTask(string name, string configurationName, TriggerInterval triggerInterval, DateTime startBoundary, TimeSpan duration, int repetitionInterval, string userId = null, string password = null)
        {
            bool success;
            try
            {
                // Connects to the Task Scheduler on the local machine; the using block releases
                // the connection on both success and exception.
                using (TaskService ts = new TaskService())
                {
                    // Create a new task definition and assign properties
                    TaskDefinition td = ts.NewTask();
                    td.RegistrationInfo.Author = TaskProductName;
                    // The registration date is the local time when OK was pressed.
                    td.RegistrationInfo.Date = DateTime.Now;
                    td.RegistrationInfo.Description = "Execute " + TaskProductName;
                    // If a run is still going when the trigger fires again, the new instance is
                    // skipped rather than queued or run in parallel.
                    td.Settings.MultipleInstances = TaskInstancesPolicy.IgnoreNew;
                    // Highest run level makes the task run with the full rights of its account
                    // rather than a limited token.
                    td.Principal.RunLevel = TaskRunLevel.Highest;
                    // A blank or whitespace user name selects the SYSTEM service account, which
                    // needs no password. Any other name is registered with Password logon, so the
                    // password must be valid when the task is registered.
                    if (string.IsNullOrWhiteSpace(userId))
                    {
                        td.Principal.UserId = "SYSTEM";
                        td.Principal.LogonType = TaskLogonType.ServiceAccount;
                    }
                    else
                    {
                        td.Principal.UserId = userId;
                        td.Principal.LogonType = TaskLogonType.Password;
                    }

                    // Create a trigger
                    #region Daily TimeSpan Method
                    DailyTrigger tr = new DailyTrigger(1);
                    // A DailyTrigger of 1 fires every day. The interval mode adds a repetition on
                    // top of it, so the minute repetition restarts each day at the start time.
                    if (triggerInterval == TriggerInterval.Daily)
                    {
                        tr.StartBoundary = startBoundary;
                    }
                    else if (triggerInterval == TriggerInterval.MinutesInterval)
                    {
                        tr.StartBoundary = startBoundary;
                        // The spin editor rejects values below 1, so the interval is at least one
                        // minute; a value of 10 gives 00:10:00.
                        tr.Repetition.Interval = TimeSpan.FromMinutes(repetitionInterval);
                        // The repetition is bounded by the chosen duration. "Indefinitely" maps to
                        // 0 minutes, giving TimeSpan.Zero, which the Task Scheduler treats as no
                        // end. With a 10 minute interval, a 00:00 start and "8 hours", the task
                        // repeats every 10 minutes until 08:00 and starts again the next day.
                        tr.Repetition.Duration = duration;
                    }
                    // Exactly one trigger is added in both modes.
                    td.Triggers.Add(tr);
                    #endregion

                    // Create an action that will launch a process whenever the task is triggered
                    ExecAction newAction = new ExecAction();
                    // The path is stored as given; an empty or missing file is not checked here
                    // and only surfaces when the task runs or is registered.
                    newAction.Path = ExecutableFullPath;
                    // Arguments are only set when they contain non-whitespace text. A blank value
                    // leaves the action with no arguments.
                    if (!string.IsNullOrWhiteSpace(ExecutableArguments))
                        newAction.Arguments = ExecutableArguments;
                    td.Actions.Add(newAction);

                    // Add to folder
                    if (!ts.RootFolder.SubFolders.Any(f => f.Name.Equals(TaskProductName, StringComparison.InvariantCultureIgnoreCase)))
                        ts.RootFolder.CreateFolder(TaskProductName);

                    // The folder is fetched again after it may have been created, so both paths
                    // end with the same folder object.
                    var folder = ts.RootFolder.SubFolders.FirstOrDefault(f => f.Name.Equals(TaskProductName, StringComparison.InvariantCultureIgnoreCase));

                    // Register the task in the product folder
                    if (string.IsNullOrWhiteSpace(userId))
                        folder.RegisterTaskDefinition(Telmevio.Common.FileSystem.RemoveInvalidChars(name, ""),
                                             td);
                    else
                        folder.RegisterTaskDefinition(Telmevio.Common.FileSystem.RemoveInvalidChars(name, ""),
                                                td,
                                                TaskCreation.CreateOrUpdate,
                                                userId,
                                                password,
                                                (string.IsNullOrWhiteSpace(userId) ? TaskLogonType.ServiceAccount : TaskLogonType.Password));
                }
                // Only reached when every step inside the using block completed without throwing.
                success = true;
            }
            catch (Exception exc)
            {
                // Any exception from the library, including a rejected user name or password, ends
                // here with its message appended.
                XtraMessageBox.Show("Unable to create a new scheduled task.\n" + exc.Message,
                                     TaskProductName,
                                     MessageBoxButtons.OK,
                                     MessageBoxIcon.Error);
                success = false;
            }
            return success;
        }
        private void RefreshTextboxes()
        {
            // A null or whitespace configuration name counts as no configuration, and the "all
            // configurations" captions are used. In the format strings {0} is the product name and
            // {1} is the configuration name. For example, "{0} (Configuration {1})" with "X" and
            // "A" gives "X (Configuration A)".
            if (string.IsNullOrWhiteSpace(_configurationName))
            {
                // string.Format writes a null TaskProductName as empty text, so an unset product
                // name yields a caption like " (All active configurations)".
                txtTaskName.Text = string.Format(_captionAllConfigurationName, TaskProductName);
                labelAction.Text = string.Format(_captionAllConfigurationLabel, TaskProductName);
            }
            else
            {
                // With product "X" and configuration "A", the default label caption gives "Process
                // configuration <b>A</b>".
                txtTaskName.Text = string.Format(_captionOneConfigurationName, TaskProductName, _configurationName);
                labelAction.Text = string.Format(_captionOneConfigurationLabel, TaskProductName, _configurationName);
            }
        }
        /// <summary>
        /// Converts the selected combo text to a span: "8 hours" maps to 480 minutes, which gives
        /// 08:00:00, and "Indefinitely" maps to 0, which gives TimeSpan.Zero.
        /// </summary>
        private TimeSpan GetRepetitionDuration()
        {
            // The combo's EditValue must be one of the _durations keys, otherwise the dictionary
            // lookup throws.
            return TimeSpan.FromMinutes(_durations[(string)comboDuration.EditValue]);
        }
        /// <summary>
        /// Keeps the user name and password editors in step with the user-account radio; the
        /// constructor also calls it once directly to set their starting state.
        /// </summary>
        private void checkAccountUser_CheckedChanged(object sender, EventArgs e)
        {
            // The flag prevents this handler from re-entering itself while it changes controls.
            if (_supressEvents) return;

            _supressEvents = true;

            // Both editors are enabled only while the user-account radio is checked.
            txtUserName.Enabled = checkAccountUser.Checked;
            txtUserPassword.Enabled = checkAccountUser.Checked;

            // Switching away from the user account clears the name and password, so a stale
            // credential is not submitted.
            if (checkAccountUser.Checked == false)
            {
                txtUserName.Text = null;
                txtUserPassword.Text = null;
            }

            // Reset after the changes so that the next real toggle is handled again.
            _supressEvents = false;
        }
        /// <summary>
        /// Validates each pending spin value before it is accepted; cancelling keeps the previous
        /// value.
        /// </summary>
        private void txtTimeInterval_EditValueChanging(object sender, DevExpress.XtraEditors.Controls.ChangingEventArgs e)
        {
            try
            {
                // A null value converts to 0 and is then rejected; a value that cannot be
                // converted throws and is rejected by the catch below.
                int interval = Convert.ToInt32(e.NewValue);
                // Intervals below 1 minute are rejected, and the editor keeps its previous value.
                if (interval < 1)
                    e.Cancel = true;
            }
            catch { e.Cancel = true; }
        }
        #endregion
        #region Fields

        /// <summary>
        /// Set only by the one-argument constructor; null selects the all-configurations captions.
        /// </summary>
        private string _configurationName = null;
        /// <summary>
        /// Guard read and written only by checkAccountUser_CheckedChanged.
        /// </summary>
        private bool _supressEvents = false;

        /// <summary>
        /// Default task name caption when no configuration is set; only {0} is filled in.
        /// </summary>
        private string _captionAllConfigurationName = "{0} (All active configurations)";
        /// <summary>
        /// Default task name caption for one configuration, using both {0} and {1}.
        /// </summary>
        private string _captionOneConfigurationName = "{0} (Configuration {1})";
        /// <summary>
        /// Contains no placeholder, so the default label does not name the product.
        /// </summary>
        private string _captionAllConfigurationLabel = "Process all active configurations.";
        /// <summary>
        /// The bold tags render because labelAction has AllowHtmlString enabled.
        /// </summary>
        private string _captionOneConfigurationLabel = "Process configuration <b>{1}</b>";

        /// <summary>
        /// The keys are the texts shown in comboDuration, and the values are minutes. For example,
        /// "6 hours" maps to 360.
        /// </summary>
        private Dictionary<string, int> _durations = new Dictionary<string, int>()
        {
            { "Indefinitely", 0 },
            { "1 hour", 60 },
            { "6 hours", 60 * 6 },
            { "8 hours", 60 * 8 },
            { "10 hours", 60 * 10 },
            { "12 hours", 60 * 12 },
            { "1 day", 60 * 24 },
        };
        #endregion

        #region Designer

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only the component container is disposed here, and only on an explicit dispose; the
            // base class handles the child controls.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TaskSchedulerDialog));
            this.groupTask = new DevExpress.XtraEditors.GroupControl();
            this.txtTaskName = new DevExpress.XtraEditors.TextEdit();
            this.labelAction = new DevExpress.XtraEditors.LabelControl();
            this.labelControl2 = new DevExpress.XtraEditors.LabelControl();
            this.labelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.groupTrigger = new DevExpress.XtraEditors.GroupControl();
            this.comboDuration = new DevExpress.XtraEditors.ComboBoxEdit();
            this.txtTimeInterval = new DevExpress.XtraEditors.SpinEdit();
            this.timeRepetitionStart = new DevExpress.XtraEditors.TimeEdit();
            this.timeDaily = new DevExpress.XtraEditors.TimeEdit();
            this.checkInterval = new DevExpress.XtraEditors.CheckEdit();
            this.labelControl4 = new DevExpress.XtraEditors.LabelControl();
            this.labelControl3 = new DevExpress.XtraEditors.LabelControl();
            this.checkDaily = new DevExpress.XtraEditors.CheckEdit();
            this.groupAccount = new DevExpress.XtraEditors.GroupControl();
            this.txtUserPassword = new DevExpress.XtraEditors.TextEdit();
            this.txtUserName = new DevExpress.XtraEditors.TextEdit();
            this.checkAccountUser = new DevExpress.XtraEditors.CheckEdit();
            this.checkAccountLocalSystem = new DevExpress.XtraEditors.CheckEdit();
            this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
            this.btnOk = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.groupTask)).BeginInit();
            this.groupTask.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtTaskName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupTrigger)).BeginInit();
            this.groupTrigger.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.comboDuration.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtTimeInterval.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.timeRepetitionStart.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.timeDaily.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkInterval.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkDaily.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupAccount)).BeginInit();
            this.groupAccount.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserPassword.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkAccountUser.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkAccountLocalSystem.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // groupTask
            // 
            this.groupTask.Controls.Add(this.txtTaskName);
            this.groupTask.Controls.Add(this.labelAction);
            this.groupTask.Controls.Add(this.labelControl2);
            this.groupTask.Controls.Add(this.labelControl1);
            this.groupTask.Location = new System.Drawing.Point(12, 12);
            this.groupTask.Name = "groupTask";
            this.groupTask.Size = new System.Drawing.Size(480, 96);
            this.groupTask.TabIndex = 0;
            this.groupTask.Text = "Task";
            // 
            // txtTaskName
            // 
            this.txtTaskName.Location = new System.Drawing.Point(88, 33);
            this.txtTaskName.Name = "txtTaskName";
            this.txtTaskName.Size = new System.Drawing.Size(376, 20);
            this.txtTaskName.TabIndex = 0;
            // 
            // labelAction
            // 
            this.labelAction.AllowHtmlString = true;
            this.labelAction.Location = new System.Drawing.Point(88, 62);
            this.labelAction.Name = "labelAction";
            this.labelAction.Size = new System.Drawing.Size(30, 13);
            this.labelAction.TabIndex = 1;
            this.labelAction.Text = "Action";
            // 
            // labelControl2
            // 
            this.labelControl2.Location = new System.Drawing.Point(16, 62);
            this.labelControl2.Name = "labelControl2";
            this.labelControl2.Size = new System.Drawing.Size(30, 13);
            this.labelControl2.TabIndex = 1;
            this.labelControl2.Text = "Action";
            // 
            // labelControl1
            // 
            this.labelControl1.Location = new System.Drawing.Point(16, 36);
            this.labelControl1.Name = "labelControl1";
            this.labelControl1.Size = new System.Drawing.Size(27, 13);
            this.labelControl1.TabIndex = 1;
            this.labelControl1.Text = "Name";
            // 
            // groupTrigger
            // 
            this.groupTrigger.Controls.Add(this.comboDuration);
            this.groupTrigger.Controls.Add(this.txtTimeInterval);
            this.groupTrigger.Controls.Add(this.timeRepetitionStart);
            this.groupTrigger.Controls.Add(this.timeDaily);
            this.groupTrigger.Controls.Add(this.checkInterval);
            this.groupTrigger.Controls.Add(this.labelControl4);
            this.groupTrigger.Controls.Add(this.labelControl3);
            this.groupTrigger.Controls.Add(this.checkDaily);
            this.groupTrigger.Location = new System.Drawing.Point(12, 114);
            this.groupTrigger.Name = "groupTrigger";
            this.groupTrigger.Size = new System.Drawing.Size(480, 96);
            this.groupTrigger.TabIndex = 1;
            this.groupTrigger.Text = "Trigger";
            // 
            // comboDuration
            // 
            this.comboDuration.EditValue = "";
            this.comboDuration.Location = new System.Drawing.Point(333, 61);
            this.comboDuration.Name = "comboDuration";
            this.comboDuration.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.comboDuration.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.comboDuration.Size = new System.Drawing.Size(100, 20);
            this.comboDuration.TabIndex = 4;
            // 
            // txtTimeInterval
            // 
            this.txtTimeInterval.EditValue = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this.txtTimeInterval.Location = new System.Drawing.Point(88, 60);
            this.txtTimeInterval.Name = "txtTimeInterval";
            this.txtTimeInterval.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.txtTimeInterval.Properties.IsFloatValue = false;
            this.txtTimeInterval.Properties.Mask.EditMask = "N00";
            this.txtTimeInterval.Properties.Mask.ShowPlaceHolders = false;
            this.txtTimeInterval.Properties.Mask.UseMaskAsDisplayFormat = true;
            this.txtTimeInterval.Size = new System.Drawing.Size(51, 20);
            this.txtTimeInterval.TabIndex = 3;
            this.txtTimeInterval.EditValueChanging += new DevExpress.XtraEditors.Controls.ChangingEventHandler(this.txtTimeInterval_EditValueChanging);
            // 
            // timeRepetitionStart
            // 
            this.timeRepetitionStart.EditValue = new System.DateTime(2013, 9, 6, 0, 0, 0, 0);
            this.timeRepetitionStart.Location = new System.Drawing.Point(241, 61);
            this.timeRepetitionStart.Name = "timeRepetitionStart";
            this.timeRepetitionStart.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.timeRepetitionStart.Size = new System.Drawing.Size(66, 20);
            this.timeRepetitionStart.TabIndex = 1;
            // 
            // timeDaily
            // 
            this.timeDaily.EditValue = new System.DateTime(2013, 9, 6, 0, 0, 0, 0);
            this.timeDaily.Location = new System.Drawing.Point(88, 36);
            this.timeDaily.Name = "timeDaily";
            this.timeDaily.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.timeDaily.Size = new System.Drawing.Size(84, 20);
            this.timeDaily.TabIndex = 1;
            // 
            // checkInterval
            // 
            this.checkInterval.Location = new System.Drawing.Point(16, 61);
            this.checkInterval.Name = "checkInterval";
            this.checkInterval.Properties.Caption = "Every";
            this.checkInterval.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio;
            this.checkInterval.Properties.RadioGroupIndex = 0;
            this.checkInterval.Size = new System.Drawing.Size(66, 19);
            this.checkInterval.TabIndex = 2;
            this.checkInterval.TabStop = false;
            // 
            // labelControl4
            // 
            this.labelControl4.Location = new System.Drawing.Point(313, 64);
            this.labelControl4.Name = "labelControl4";
            this.labelControl4.Size = new System.Drawing.Size(14, 13);
            this.labelControl4.TabIndex = 1;
            this.labelControl4.Text = "for";
            // 
            // labelControl3
            // 
            this.labelControl3.Location = new System.Drawing.Point(145, 64);
            this.labelControl3.Name = "labelControl3";
            this.labelControl3.Size = new System.Drawing.Size(90, 13);
            this.labelControl3.TabIndex = 1;
            this.labelControl3.Text = "Minutes starting at";
            // 
            // checkDaily
            // 
            this.checkDaily.Location = new System.Drawing.Point(16, 36);
            this.checkDaily.Name = "checkDaily";
            this.checkDaily.Properties.Caption = "Daily at";
            this.checkDaily.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio;
            this.checkDaily.Properties.RadioGroupIndex = 0;
            this.checkDaily.Size = new System.Drawing.Size(66, 19);
            this.checkDaily.TabIndex = 0;
            this.checkDaily.TabStop = false;
            // 
            // groupAccount
            // 
            this.groupAccount.Controls.Add(this.txtUserPassword);
            this.groupAccount.Controls.Add(this.txtUserName);
            this.groupAccount.Controls.Add(this.checkAccountUser);
            this.groupAccount.Controls.Add(this.checkAccountLocalSystem);
            this.groupAccount.Location = new System.Drawing.Point(12, 216);
            this.groupAccount.Name = "groupAccount";
            this.groupAccount.Size = new System.Drawing.Size(480, 158);
            this.groupAccount.TabIndex = 2;
            this.groupAccount.Text = "Windows Account";
            // 
            // txtUserPassword
            // 
            this.txtUserPassword.Location = new System.Drawing.Point(38, 112);
            this.txtUserPassword.Name = "txtUserPassword";
            this.txtUserPassword.Properties.NullValuePrompt = "(Enter the password)";
            this.txtUserPassword.Properties.NullValuePromptShowForEmptyValue = true;
            this.txtUserPassword.Properties.UseSystemPasswordChar = true;
            this.txtUserPassword.Size = new System.Drawing.Size(376, 20);
            this.txtUserPassword.TabIndex = 3;
            // 
            // txtUserName
            // 
            this.txtUserName.Location = new System.Drawing.Point(38, 86);
            this.txtUserName.Name = "txtUserName";
            this.txtUserName.Properties.NullValuePrompt = "(Enter the user name)";
            this.txtUserName.Properties.NullValuePromptShowForEmptyValue = true;
            this.txtUserName.Size = new System.Drawing.Size(376, 20);
            this.txtUserName.TabIndex = 2;
            // 
            // checkAccountUser
            // 
            this.checkAccountUser.Location = new System.Drawing.Point(16, 61);
            this.checkAccountUser.Name = "checkAccountUser";
            this.checkAccountUser.Properties.Caption = "Account of User";
            this.checkAccountUser.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio;
            this.checkAccountUser.Properties.RadioGroupIndex = 0;
            this.checkAccountUser.Size = new System.Drawing.Size(156, 19);
            this.checkAccountUser.TabIndex = 1;
            this.checkAccountUser.TabStop = false;
            this.checkAccountUser.CheckedChanged += new System.EventHandler(this.checkAccountUser_CheckedChanged);
            // 
            // checkAccountLocalSystem
            // 
            this.checkAccountLocalSystem.Location = new System.Drawing.Point(16, 36);
            this.checkAccountLocalSystem.Name = "checkAccountLocalSystem";
            this.checkAccountLocalSystem.Properties.Caption = "Local System Account";
            this.checkAccountLocalSystem.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio;
            this.checkAccountLocalSystem.Properties.RadioGroupIndex = 0;
            this.checkAccountLocalSystem.Size = new System.Drawing.Size(142, 19);
            this.checkAccountLocalSystem.TabIndex = 0;
            this.checkAccountLocalSystem.TabStop = false;
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(417, 380);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(336, 380);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 3;
            this.btnOk.Text = "OK";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // TaskSchedulerDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(504, 415);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.groupAccount);
            this.Controls.Add(this.groupTrigger);
            this.Controls.Add(this.groupTask);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "TaskSchedulerDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Schedule Task";
            ((System.ComponentModel.ISupportInitialize)(this.groupTask)).EndInit();
            this.groupTask.ResumeLayout(false);
            this.groupTask.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtTaskName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupTrigger)).EndInit();
            this.groupTrigger.ResumeLayout(false);
            this.groupTrigger.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.comboDuration.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtTimeInterval.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.timeRepetitionStart.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.timeDaily.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkInterval.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkDaily.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupAccount)).EndInit();
            this.groupAccount.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.txtUserPassword.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkAccountUser.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkAccountLocalSystem.Properties)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        #endregion
    }
}
