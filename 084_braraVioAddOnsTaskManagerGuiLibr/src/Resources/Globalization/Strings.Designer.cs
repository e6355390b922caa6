namespace braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization {
    /// <summary>
    ///   Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    /// </summary>
    // Diese Klasse wurde von der StronglyTypedResourceBuilder automatisch generiert
    // -Klasse über ein Tool wie ResGen oder Visual Studio automatisch generiert.
    // Um einen Member hinzuzufügen oder zu entfernen, bearbeiten Sie die .ResX-Datei und führen Sie dann ResGen
    // mit der /str-Option erneut aus, oder Sie erstellen Ihr VS-Projekt neu.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        /// <summary>
        ///   Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if ((resourceMan == null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        ///   Ressourcenzuordnungen mithilfe dieser stark typisierten Ressourcenklasse.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static string About_AllRightsReserved {
            get {
                return ResourceManager.GetString("About_AllRightsReserved", resourceCulture);
            }
        }
        
        public static string About_Coding {
            get {
                return ResourceManager.GetString("About_Coding", resourceCulture);
            }
        }
        
        public static string About_Concept {
            get {
                return ResourceManager.GetString("About_Concept", resourceCulture);
            }
        }
        
        public static string About_Copyright {
            get {
                return ResourceManager.GetString("About_Copyright", resourceCulture);
            }
        }
        
        public static string About_Credits {
            get {
                return ResourceManager.GetString("About_Credits", resourceCulture);
            }
        }
        
        public static string About_GraphicDesign {
            get {
                return ResourceManager.GetString("About_GraphicDesign", resourceCulture);
            }
        }
        
        public static string About_ProgramName {
            get {
                return ResourceManager.GetString("About_ProgramName", resourceCulture);
            }
        }
        
        public static string About_Qualitycontrol {
            get {
                return ResourceManager.GetString("About_Qualitycontrol", resourceCulture);
            }
        }
        
        public static string ApplicationTitle {
            get {
                return ResourceManager.GetString("ApplicationTitle", resourceCulture);
            }
        }
        
        public static string Apply {
            get {
                return ResourceManager.GetString("Apply", resourceCulture);
            }
        }
        
        public static string Button_RepeatSettings {
            get {
                return ResourceManager.GetString("Button_RepeatSettings", resourceCulture);
            }
        }
        
        public static string Button_Snooze {
            get {
                return ResourceManager.GetString("Button_Snooze", resourceCulture);
            }
        }
        
        public static string Button_TaskSettings {
            get {
                return ResourceManager.GetString("Button_TaskSettings", resourceCulture);
            }
        }
        
        public static string Cancel {
            get {
                return ResourceManager.GetString("Cancel", resourceCulture);
            }
        }
        
        public static string Category_None {
            get {
                return ResourceManager.GetString("Category_None", resourceCulture);
            }
        }
        
        public static string CheckBox_CompleteTasks {
            get {
                return ResourceManager.GetString("CheckBox_CompleteTasks", resourceCulture);
            }
        }
        
        public static string CheckBox_DelegatedTasks {
            get {
                return ResourceManager.GetString("CheckBox_DelegatedTasks", resourceCulture);
            }
        }
        
        public static string CheckBox_GroupTasks {
            get {
                return ResourceManager.GetString("CheckBox_GroupTasks", resourceCulture);
            }
        }
        
        public static string CheckBox_NotifyTaskCompletion {
            get {
                return ResourceManager.GetString("CheckBox_NotifyTaskCompletion", resourceCulture);
            }
        }
        
        public static string CheckBox_Remind {
            get {
                return ResourceManager.GetString("CheckBox_Remind", resourceCulture);
            }
        }
        
        public static string CheckBox_UserTasks {
            get {
                return ResourceManager.GetString("CheckBox_UserTasks", resourceCulture);
            }
        }
        
        public static string Close {
            get {
                return ResourceManager.GetString("Close", resourceCulture);
            }
        }
        
        public static string DateGroup_CurrentMonthEnd {
            get {
                return ResourceManager.GetString("DateGroup_CurrentMonthEnd", resourceCulture);
            }
        }
        
        public static string DateGroup_CurrentMonthStart {
            get {
                return ResourceManager.GetString("DateGroup_CurrentMonthStart", resourceCulture);
            }
        }
        
        public static string DateGroup_CurrentWeek {
            get {
                return ResourceManager.GetString("DateGroup_CurrentWeek", resourceCulture);
            }
        }
        
        public static string DateGroup_LastMonth {
            get {
                return ResourceManager.GetString("DateGroup_LastMonth", resourceCulture);
            }
        }
        
        public static string DateGroup_LastWeek {
            get {
                return ResourceManager.GetString("DateGroup_LastWeek", resourceCulture);
            }
        }
        
        public static string DateGroup_Later {
            get {
                return ResourceManager.GetString("DateGroup_Later", resourceCulture);
            }
        }
        
        public static string DateGroup_NextMonth {
            get {
                return ResourceManager.GetString("DateGroup_NextMonth", resourceCulture);
            }
        }
        
        public static string DateGroup_NextWeek {
            get {
                return ResourceManager.GetString("DateGroup_NextWeek", resourceCulture);
            }
        }
        
        public static string DateGroup_Older {
            get {
                return ResourceManager.GetString("DateGroup_Older", resourceCulture);
            }
        }
        
        public static string DayOfWeek_Fri {
            get {
                return ResourceManager.GetString("DayOfWeek_Fri", resourceCulture);
            }
        }
        
        public static string DayOfWeek_Mon {
            get {
                return ResourceManager.GetString("DayOfWeek_Mon", resourceCulture);
            }
        }
        
        public static string DayOfWeek_Sat {
            get {
                return ResourceManager.GetString("DayOfWeek_Sat", resourceCulture);
            }
        }
        
        public static string DayOfWeek_Sun {
            get {
                return ResourceManager.GetString("DayOfWeek_Sun", resourceCulture);
            }
        }
        
        public static string DayOfWeek_Thu {
            get {
                return ResourceManager.GetString("DayOfWeek_Thu", resourceCulture);
            }
        }
        
        public static string DayOfWeek_Tue {
            get {
                return ResourceManager.GetString("DayOfWeek_Tue", resourceCulture);
            }
        }
        
        public static string DayOfWeek_Wed {
            get {
                return ResourceManager.GetString("DayOfWeek_Wed", resourceCulture);
            }
        }
        
        public static string DelegateTaskWindow_Title {
            get {
                return ResourceManager.GetString("DelegateTaskWindow_Title", resourceCulture);
            }
        }
        
        public static string Exception_DatedVersion {
            get {
                return ResourceManager.GetString("Exception_DatedVersion", resourceCulture);
            }
        }
        
        public static string Exception_NoLicense {
            get {
                return ResourceManager.GetString("Exception_NoLicense", resourceCulture);
            }
        }
        
        public static string Exception_NotAllAlarmsProcessed {
            get {
                return ResourceManager.GetString("Exception_NotAllAlarmsProcessed", resourceCulture);
            }
        }
        
        public static string Exception_OutlookSyncNotRegistered {
            get {
                return ResourceManager.GetString("Exception_OutlookSyncNotRegistered", resourceCulture);
            }
        }
        
        public static string Exception_TaskNotTransfered {
            get {
                return ResourceManager.GetString("Exception_TaskNotTransfered", resourceCulture);
            }
        }
        
        public static string ExceptionsWhileLoadingAlarmRepo {
            get {
                return ResourceManager.GetString("ExceptionsWhileLoadingAlarmRepo", resourceCulture);
            }
        }
        
        public static string Exit {
            get {
                return ResourceManager.GetString("Exit", resourceCulture);
            }
        }
        
        public static string Expander_MoreInfo {
            get {
                return ResourceManager.GetString("Expander_MoreInfo", resourceCulture);
            }
        }
        
        public static string GridViewCountFunction_TaskCount {
            get {
                return ResourceManager.GetString("GridViewCountFunction_TaskCount", resourceCulture);
            }
        }
        
        public static string GridViewGroupPanelText {
            get {
                return ResourceManager.GetString("GridViewGroupPanelText", resourceCulture);
            }
        }
        
        public static string GridViewGroupPanelTopTextGrouped {
            get {
                return ResourceManager.GetString("GridViewGroupPanelTopTextGrouped", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Alarm {
            get {
                return ResourceManager.GetString("GridViewHeader_Alarm", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Category {
            get {
                return ResourceManager.GetString("GridViewHeader_Category", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Concerns {
            get {
                return ResourceManager.GetString("GridViewHeader_Concerns", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Description {
            get {
                return ResourceManager.GetString("GridViewHeader_Description", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Done {
            get {
                return ResourceManager.GetString("GridViewHeader_Done", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Duration {
            get {
                return ResourceManager.GetString("GridViewHeader_Duration", resourceCulture);
            }
        }
        
        public static string GridViewHeader_End {
            get {
                return ResourceManager.GetString("GridViewHeader_End", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Link {
            get {
                return ResourceManager.GetString("GridViewHeader_Link", resourceCulture);
            }
        }
        
        public static string GridViewHeader_ModifiedOn {
            get {
                return ResourceManager.GetString("GridViewHeader_ModifiedOn", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Name {
            get {
                return ResourceManager.GetString("GridViewHeader_Name", resourceCulture);
            }
        }
        
        public static string GridViewHeader_PreAlarm {
            get {
                return ResourceManager.GetString("GridViewHeader_PreAlarm", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Remind {
            get {
                return ResourceManager.GetString("GridViewHeader_Remind", resourceCulture);
            }
        }
        
        public static string GridViewHeader_RemindBeforeEnd {
            get {
                return ResourceManager.GetString("GridViewHeader_RemindBeforeEnd", resourceCulture);
            }
        }
        
        public static string GridViewHeader_RemindOn {
            get {
                return ResourceManager.GetString("GridViewHeader_RemindOn", resourceCulture);
            }
        }
        
        public static string GridViewHeader_RemindTime {
            get {
                return ResourceManager.GetString("GridViewHeader_RemindTime", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Responsible {
            get {
                return ResourceManager.GetString("GridViewHeader_Responsible", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Start {
            get {
                return ResourceManager.GetString("GridViewHeader_Start", resourceCulture);
            }
        }
        
        public static string GridViewHeader_StartFromToday {
            get {
                return ResourceManager.GetString("GridViewHeader_StartFromToday", resourceCulture);
            }
        }
        
        public static string GridViewHeader_State {
            get {
                return ResourceManager.GetString("GridViewHeader_State", resourceCulture);
            }
        }
        
        public static string GridViewHeader_Subject {
            get {
                return ResourceManager.GetString("GridViewHeader_Subject", resourceCulture);
            }
        }
        
        public static string GridViewHeader_TableName {
            get {
                return ResourceManager.GetString("GridViewHeader_TableName", resourceCulture);
            }
        }
        
        public static string GridViewHeader_TaskType {
            get {
                return ResourceManager.GetString("GridViewHeader_TaskType", resourceCulture);
            }
        }
        
        public static string GridViewHeader_TemplateName {
            get {
                return ResourceManager.GetString("GridViewHeader_TemplateName", resourceCulture);
            }
        }
        
        public static string Grouping_RegularTasksAndAlarms {
            get {
                return ResourceManager.GetString("Grouping_RegularTasksAndAlarms", resourceCulture);
            }
        }
        
        public static string Grouping_RepeatTasks {
            get {
                return ResourceManager.GetString("Grouping_RepeatTasks", resourceCulture);
            }
        }
        
        public static string HeaderText_ActiveUser {
            get {
                return ResourceManager.GetString("HeaderText_ActiveUser", resourceCulture);
            }
        }
        
        public static string HeaderText_Group {
            get {
                return ResourceManager.GetString("HeaderText_Group", resourceCulture);
            }
        }
        
        public static string HeaderText_InactiveUser {
            get {
                return ResourceManager.GetString("HeaderText_InactiveUser", resourceCulture);
            }
        }
        
        public static string HeaderText_User {
            get {
                return ResourceManager.GetString("HeaderText_User", resourceCulture);
            }
        }
        
        public static string Importance_High {
            get {
                return ResourceManager.GetString("Importance_High", resourceCulture);
            }
        }
        
        public static string Importance_Low {
            get {
                return ResourceManager.GetString("Importance_Low", resourceCulture);
            }
        }
        
        public static string Importance_Normal {
            get {
                return ResourceManager.GetString("Importance_Normal", resourceCulture);
            }
        }
        
        public static string Info_NotAllAlarmsProcessed {
            get {
                return ResourceManager.GetString("Info_NotAllAlarmsProcessed", resourceCulture);
            }
        }
        
        public static string Label_AboutTaskManager {
            get {
                return ResourceManager.GetString("Label_AboutTaskManager", resourceCulture);
            }
        }
        
        public static string Label_ApplicationActivate {
            get {
                return ResourceManager.GetString("Label_ApplicationActivate", resourceCulture);
            }
        }
        
        public static string Label_AvailableColumns {
            get {
                return ResourceManager.GetString("Label_AvailableColumns", resourceCulture);
            }
        }
        
        public static string Label_Begins {
            get {
                return ResourceManager.GetString("Label_Begins", resourceCulture);
            }
        }
        
        public static string Label_Category {
            get {
                return ResourceManager.GetString("Label_Category", resourceCulture);
            }
        }
        
        public static string Label_CheckReminder {
            get {
                return ResourceManager.GetString("Label_CheckReminder", resourceCulture);
            }
        }
        
        public static string Label_CheckReminderEvery {
            get {
                return ResourceManager.GetString("Label_CheckReminderEvery", resourceCulture);
            }
        }
        
        public static string Label_Configuration {
            get {
                return ResourceManager.GetString("Label_Configuration", resourceCulture);
            }
        }
        
        public static string Label_Create {
            get {
                return ResourceManager.GetString("Label_Create", resourceCulture);
            }
        }
        
        public static string Label_CreatedBy {
            get {
                return ResourceManager.GetString("Label_CreatedBy", resourceCulture);
            }
        }
        
        public static string Label_Day_s {
            get {
                return ResourceManager.GetString("Label_Day_s", resourceCulture);
            }
        }
        
        public static string Label_Days {
            get {
                return ResourceManager.GetString("Label_Days", resourceCulture);
            }
        }
        
        public static string Label_DaysEarlier {
            get {
                return ResourceManager.GetString("Label_DaysEarlier", resourceCulture);
            }
        }
        
        public static string Label_Delegate {
            get {
                return ResourceManager.GetString("Label_Delegate", resourceCulture);
            }
        }
        
        public static string Label_DelegateTask {
            get {
                return ResourceManager.GetString("Label_DelegateTask", resourceCulture);
            }
        }
        
        public static string Label_Details {
            get {
                return ResourceManager.GetString("Label_Details", resourceCulture);
            }
        }
        
        public static string Label_DoneBy {
            get {
                return ResourceManager.GetString("Label_DoneBy", resourceCulture);
            }
        }
        
        public static string Label_DoneInPercent {
            get {
                return ResourceManager.GetString("Label_DoneInPercent", resourceCulture);
            }
        }
        
        public static string Label_Duration {
            get {
                return ResourceManager.GetString("Label_Duration", resourceCulture);
            }
        }
        
        public static string Label_Embedded {
            get {
                return ResourceManager.GetString("Label_Embedded", resourceCulture);
            }
        }
        
        public static string Label_End {
            get {
                return ResourceManager.GetString("Label_End", resourceCulture);
            }
        }
        
        public static string Label_EndRepetition {
            get {
                return ResourceManager.GetString("Label_EndRepetition", resourceCulture);
            }
        }
        
        public static string Label_EndRepetitionAfter {
            get {
                return ResourceManager.GetString("Label_EndRepetitionAfter", resourceCulture);
            }
        }
        
        public static string Label_EndRepetitionAppearances {
            get {
                return ResourceManager.GetString("Label_EndRepetitionAppearances", resourceCulture);
            }
        }
        
        public static string Label_EndRepetitionNever {
            get {
                return ResourceManager.GetString("Label_EndRepetitionNever", resourceCulture);
            }
        }
        
        public static string Label_EndRepetitionOn {
            get {
                return ResourceManager.GetString("Label_EndRepetitionOn", resourceCulture);
            }
        }
        
        public static string Label_Every {
            get {
                return ResourceManager.GetString("Label_Every", resourceCulture);
            }
        }
        
        public static string Label_Filter {
            get {
                return ResourceManager.GetString("Label_Filter", resourceCulture);
            }
        }
        
        public static string Label_FollowingError {
            get {
                return ResourceManager.GetString("Label_FollowingError", resourceCulture);
            }
        }
        
        public static string Label_In {
            get {
                return ResourceManager.GetString("Label_In", resourceCulture);
            }
        }
        
        public static string Label_Initialization {
            get {
                return ResourceManager.GetString("Label_Initialization", resourceCulture);
            }
        }
        
        public static string Label_InvalidAlarms {
            get {
                return ResourceManager.GetString("Label_InvalidAlarms", resourceCulture);
            }
        }
        
        public static string Label_InWindow {
            get {
                return ResourceManager.GetString("Label_InWindow", resourceCulture);
            }
        }
        
        public static string Label_Link {
            get {
                return ResourceManager.GetString("Label_Link", resourceCulture);
            }
        }
        
        public static string Label_LinkWith {
            get {
                return ResourceManager.GetString("Label_LinkWith", resourceCulture);
            }
        }
        
        public static string Label_Minutes {
            get {
                return ResourceManager.GetString("Label_Minutes", resourceCulture);
            }
        }
        
        public static string Label_month_s {
            get {
                return ResourceManager.GetString("Label_month_s", resourceCulture);
            }
        }
        
        public static string Label_MoveDate {
            get {
                return ResourceManager.GetString("Label_MoveDate", resourceCulture);
            }
        }
        
        public static string Label_Next {
            get {
                return ResourceManager.GetString("Label_Next", resourceCulture);
            }
        }
        
        public static string Label_NextTask {
            get {
                return ResourceManager.GetString("Label_NextTask", resourceCulture);
            }
        }
        
        public static string Label_NotComplete {
            get {
                return ResourceManager.GetString("Label_NotComplete", resourceCulture);
            }
        }
        
        public static string Label_On {
            get {
                return ResourceManager.GetString("Label_On", resourceCulture);
            }
        }
        
        public static string Label_Priority {
            get {
                return ResourceManager.GetString("Label_Priority", resourceCulture);
            }
        }
        
        public static string Label_RefreshTasks {
            get {
                return ResourceManager.GetString("Label_RefreshTasks", resourceCulture);
            }
        }
        
        public static string Label_RefreshTasksEvery {
            get {
                return ResourceManager.GetString("Label_RefreshTasksEvery", resourceCulture);
            }
        }
        
        public static string Label_Remind {
            get {
                return ResourceManager.GetString("Label_Remind", resourceCulture);
            }
        }
        
        public static string Label_Reminder {
            get {
                return ResourceManager.GetString("Label_Reminder", resourceCulture);
            }
        }
        
        public static string Label_Reminders {
            get {
                return ResourceManager.GetString("Label_Reminders", resourceCulture);
            }
        }
        
        public static string Label_RemoveLink {
            get {
                return ResourceManager.GetString("Label_RemoveLink", resourceCulture);
            }
        }
        
        public static string Label_Repeat {
            get {
                return ResourceManager.GetString("Label_Repeat", resourceCulture);
            }
        }
        
        public static string Label_RepeatByDayOfMonth {
            get {
                return ResourceManager.GetString("Label_RepeatByDayOfMonth", resourceCulture);
            }
        }
        
        public static string Label_RepeatByDayOfWeek {
            get {
                return ResourceManager.GetString("Label_RepeatByDayOfWeek", resourceCulture);
            }
        }
        
        public static string Label_RepeatOn {
            get {
                return ResourceManager.GetString("Label_RepeatOn", resourceCulture);
            }
        }
        
        public static string Label_RepeatType {
            get {
                return ResourceManager.GetString("Label_RepeatType", resourceCulture);
            }
        }
        
        public static string Label_Responsible {
            get {
                return ResourceManager.GetString("Label_Responsible", resourceCulture);
            }
        }
        
        public static string Label_Search {
            get {
                return ResourceManager.GetString("Label_Search", resourceCulture);
            }
        }
        
        public static string Label_SelectCurrentUser {
            get {
                return ResourceManager.GetString("Label_SelectCurrentUser", resourceCulture);
            }
        }
        
        public static string Label_SettingsForFutureRecurringTasks {
            get {
                return ResourceManager.GetString("Label_SettingsForFutureRecurringTasks", resourceCulture);
            }
        }
        
        public static string Label_SettingsForRecurringTasks {
            get {
                return ResourceManager.GetString("Label_SettingsForRecurringTasks", resourceCulture);
            }
        }
        
        public static string Label_ShowReminder {
            get {
                return ResourceManager.GetString("Label_ShowReminder", resourceCulture);
            }
        }
        
        public static string Label_Start {
            get {
                return ResourceManager.GetString("Label_Start", resourceCulture);
            }
        }
        
        public static string Label_State {
            get {
                return ResourceManager.GetString("Label_State", resourceCulture);
            }
        }
        
        public static string Label_Subject {
            get {
                return ResourceManager.GetString("Label_Subject", resourceCulture);
            }
        }
        
        public static string Label_Summary {
            get {
                return ResourceManager.GetString("Label_Summary", resourceCulture);
            }
        }
        
        public static string Label_TasksRefreshPeriod {
            get {
                return ResourceManager.GetString("Label_TasksRefreshPeriod", resourceCulture);
            }
        }
        
        public static string Label_TaskType {
            get {
                return ResourceManager.GetString("Label_TaskType", resourceCulture);
            }
        }
        
        public static string Label_UnknownError {
            get {
                return ResourceManager.GetString("Label_UnknownError", resourceCulture);
            }
        }
        
        public static string Label_Value {
            get {
                return ResourceManager.GetString("Label_Value", resourceCulture);
            }
        }
        
        public static string Label_ValueList {
            get {
                return ResourceManager.GetString("Label_ValueList", resourceCulture);
            }
        }
        
        public static string Label_week_s {
            get {
                return ResourceManager.GetString("Label_week_s", resourceCulture);
            }
        }
        
        public static string Label_year_s {
            get {
                return ResourceManager.GetString("Label_year_s", resourceCulture);
            }
        }
        
        public static string LoadDialog_TryingToInitializeInSeconds {
            get {
                return ResourceManager.GetString("LoadDialog_TryingToInitializeInSeconds", resourceCulture);
            }
        }
        
        public static string MenuItem_Close {
            get {
                return ResourceManager.GetString("MenuItem_Close", resourceCulture);
            }
        }
        
        public static string MenuItem_ColumnVisibility {
            get {
                return ResourceManager.GetString("MenuItem_ColumnVisibility", resourceCulture);
            }
        }
        
        public static string MenuItem_DeleteTask {
            get {
                return ResourceManager.GetString("MenuItem_DeleteTask", resourceCulture);
            }
        }
        
        public static string MenuItem_DuplicateTask {
            get {
                return ResourceManager.GetString("MenuItem_DuplicateTask", resourceCulture);
            }
        }
        
        public static string MenuItem_EditCategories {
            get {
                return ResourceManager.GetString("MenuItem_EditCategories", resourceCulture);
            }
        }
        
        public static string MenuItem_Extras {
            get {
                return ResourceManager.GetString("MenuItem_Extras", resourceCulture);
            }
        }
        
        public static string MenuItem_Info {
            get {
                return ResourceManager.GetString("MenuItem_Info", resourceCulture);
            }
        }
        
        public static string MenuItem_MarkAsRead {
            get {
                return ResourceManager.GetString("MenuItem_MarkAsRead", resourceCulture);
            }
        }
        
        public static string MenuItem_MarkAsUnread {
            get {
                return ResourceManager.GetString("MenuItem_MarkAsUnread", resourceCulture);
            }
        }
        
        public static string MenuItem_NewTask {
            get {
                return ResourceManager.GetString("MenuItem_NewTask", resourceCulture);
            }
        }
        
        public static string MenuItem_NewTaskFromTemplate {
            get {
                return ResourceManager.GetString("MenuItem_NewTaskFromTemplate", resourceCulture);
            }
        }
        
        public static string MenuItem_OpenTaskManager {
            get {
                return ResourceManager.GetString("MenuItem_OpenTaskManager", resourceCulture);
            }
        }
        
        public static string MenuItem_Refresh {
            get {
                return ResourceManager.GetString("MenuItem_Refresh", resourceCulture);
            }
        }
        
        public static string MenuItem_RepeatTask {
            get {
                return ResourceManager.GetString("MenuItem_RepeatTask", resourceCulture);
            }
        }
        
        public static string MenuItem_SaveTask {
            get {
                return ResourceManager.GetString("MenuItem_SaveTask", resourceCulture);
            }
        }
        
        public static string MenuItem_ShowCompleteTasks {
            get {
                return ResourceManager.GetString("MenuItem_ShowCompleteTasks", resourceCulture);
            }
        }
        
        public static string MenuItem_ShowDelegatedTasks {
            get {
                return ResourceManager.GetString("MenuItem_ShowDelegatedTasks", resourceCulture);
            }
        }
        
        public static string MenuItem_ShowGroupTasks {
            get {
                return ResourceManager.GetString("MenuItem_ShowGroupTasks", resourceCulture);
            }
        }
        
        public static string MenuItem_ShowRemindWindow {
            get {
                return ResourceManager.GetString("MenuItem_ShowRemindWindow", resourceCulture);
            }
        }
        
        public static string MenuItem_ShowUpcomingTasks {
            get {
                return ResourceManager.GetString("MenuItem_ShowUpcomingTasks", resourceCulture);
            }
        }
        
        public static string MenuItem_ShowUserTasks {
            get {
                return ResourceManager.GetString("MenuItem_ShowUserTasks", resourceCulture);
            }
        }
        
        public static string MenuItem_Start {
            get {
                return ResourceManager.GetString("MenuItem_Start", resourceCulture);
            }
        }
        
        public static string MenuItem_Task {
            get {
                return ResourceManager.GetString("MenuItem_Task", resourceCulture);
            }
        }
        
        public static string MenuItem_TransferToOutlook {
            get {
                return ResourceManager.GetString("MenuItem_TransferToOutlook", resourceCulture);
            }
        }
        
        public static string MenuItem_View {
            get {
                return ResourceManager.GetString("MenuItem_View", resourceCulture);
            }
        }
        
        public static string Message_LoadingTaskManager {
            get {
                return ResourceManager.GetString("Message_LoadingTaskManager", resourceCulture);
            }
        }
        
        public static string ModifierKey_Ctrl {
            get {
                return ResourceManager.GetString("ModifierKey_Ctrl", resourceCulture);
            }
        }
        
        public static string ModifierKey_Shift {
            get {
                return ResourceManager.GetString("ModifierKey_Shift", resourceCulture);
            }
        }
        
        public static string MsgBox_AskDelete {
            get {
                return ResourceManager.GetString("MsgBox_AskDelete", resourceCulture);
            }
        }
        
        public static string MsgBox_AskDeleteRecurring {
            get {
                return ResourceManager.GetString("MsgBox_AskDeleteRecurring", resourceCulture);
            }
        }
        
        public static string MsgBox_AskSave {
            get {
                return ResourceManager.GetString("MsgBox_AskSave", resourceCulture);
            }
        }
        
        public static string MsgBox_ChangesDiscarded {
            get {
                return ResourceManager.GetString("MsgBox_ChangesDiscarded", resourceCulture);
            }
        }
        
        public static string Pane_CategoryFilter {
            get {
                return ResourceManager.GetString("Pane_CategoryFilter", resourceCulture);
            }
        }
        
        public static string Pane_TaskDetails {
            get {
                return ResourceManager.GetString("Pane_TaskDetails", resourceCulture);
            }
        }
        
        public static string Pane_TaskGrid {
            get {
                return ResourceManager.GetString("Pane_TaskGrid", resourceCulture);
            }
        }
        
        public static string Pane_UpcomingTasks {
            get {
                return ResourceManager.GetString("Pane_UpcomingTasks", resourceCulture);
            }
        }
        
        public static string Pane_View {
            get {
                return ResourceManager.GetString("Pane_View", resourceCulture);
            }
        }
        
        public static string RepeatType_Daily {
            get {
                return ResourceManager.GetString("RepeatType_Daily", resourceCulture);
            }
        }
        
        public static string RepeatType_EveryMWF {
            get {
                return ResourceManager.GetString("RepeatType_EveryMWF", resourceCulture);
            }
        }
        
        public static string RepeatType_EveryTT {
            get {
                return ResourceManager.GetString("RepeatType_EveryTT", resourceCulture);
            }
        }
        
        public static string RepeatType_Monthly {
            get {
                return ResourceManager.GetString("RepeatType_Monthly", resourceCulture);
            }
        }
        
        public static string RepeatType_OnWeekdays {
            get {
                return ResourceManager.GetString("RepeatType_OnWeekdays", resourceCulture);
            }
        }
        
        public static string RepeatType_Weekly {
            get {
                return ResourceManager.GetString("RepeatType_Weekly", resourceCulture);
            }
        }
        
        public static string RepeatType_Yearly {
            get {
                return ResourceManager.GetString("RepeatType_Yearly", resourceCulture);
            }
        }
        
        public static string Save {
            get {
                return ResourceManager.GetString("Save", resourceCulture);
            }
        }
        
        public static string SnoozeTime_1_Day {
            get {
                return ResourceManager.GetString("SnoozeTime_1_Day", resourceCulture);
            }
        }
        
        public static string SnoozeTime_1_Hour {
            get {
                return ResourceManager.GetString("SnoozeTime_1_Hour", resourceCulture);
            }
        }
        
        public static string SnoozeTime_1_Week {
            get {
                return ResourceManager.GetString("SnoozeTime_1_Week", resourceCulture);
            }
        }
        
        public static string SnoozeTime_10_Minutes {
            get {
                return ResourceManager.GetString("SnoozeTime_10_Minutes", resourceCulture);
            }
        }
        
        public static string SnoozeTime_15_Minutes {
            get {
                return ResourceManager.GetString("SnoozeTime_15_Minutes", resourceCulture);
            }
        }
        
        public static string SnoozeTime_2_Days {
            get {
                return ResourceManager.GetString("SnoozeTime_2_Days", resourceCulture);
            }
        }
        
        public static string SnoozeTime_2_Hours {
            get {
                return ResourceManager.GetString("SnoozeTime_2_Hours", resourceCulture);
            }
        }
        
        public static string SnoozeTime_2_Weeks {
            get {
                return ResourceManager.GetString("SnoozeTime_2_Weeks", resourceCulture);
            }
        }
        
        public static string SnoozeTime_3_Days {
            get {
                return ResourceManager.GetString("SnoozeTime_3_Days", resourceCulture);
            }
        }
        
        public static string SnoozeTime_30_Minutes {
            get {
                return ResourceManager.GetString("SnoozeTime_30_Minutes", resourceCulture);
            }
        }
        
        public static string SnoozeTime_4_Days {
            get {
                return ResourceManager.GetString("SnoozeTime_4_Days", resourceCulture);
            }
        }
        
        public static string SnoozeTime_4_Hours {
            get {
                return ResourceManager.GetString("SnoozeTime_4_Hours", resourceCulture);
            }
        }
        
        public static string SnoozeTime_5_Minutes {
            get {
                return ResourceManager.GetString("SnoozeTime_5_Minutes", resourceCulture);
            }
        }
        
        public static string SnoozeTime_8_Hours {
            get {
                return ResourceManager.GetString("SnoozeTime_8_Hours", resourceCulture);
            }
        }
        
        public static string State_Acknowledged {
            get {
                return ResourceManager.GetString("State_Acknowledged", resourceCulture);
            }
        }
        
        public static string State_Complete {
            get {
                return ResourceManager.GetString("State_Complete", resourceCulture);
            }
        }
        
        public static string State_Deferred {
            get {
                return ResourceManager.GetString("State_Deferred", resourceCulture);
            }
        }
        
        public static string State_InProgress {
            get {
                return ResourceManager.GetString("State_InProgress", resourceCulture);
            }
        }
        
        public static string State_InWaiting {
            get {
                return ResourceManager.GetString("State_InWaiting", resourceCulture);
            }
        }
        
        public static string State_NotStarted {
            get {
                return ResourceManager.GetString("State_NotStarted", resourceCulture);
            }
        }
        
        public static string State_ReadyMade {
            get {
                return ResourceManager.GetString("State_ReadyMade", resourceCulture);
            }
        }
        
        public static string StatusBarItem_CategoryFilter {
            get {
                return ResourceManager.GetString("StatusBarItem_CategoryFilter", resourceCulture);
            }
        }
        
        public static string StatusBarItem_LastRefresh {
            get {
                return ResourceManager.GetString("StatusBarItem_LastRefresh", resourceCulture);
            }
        }
        
        public static string StatusBarItem_TaskCount {
            get {
                return ResourceManager.GetString("StatusBarItem_TaskCount", resourceCulture);
            }
        }
        
        public static string StatusBarItem_User {
            get {
                return ResourceManager.GetString("StatusBarItem_User", resourceCulture);
            }
        }
        
        public static string TipText_newTask {
            get {
                return ResourceManager.GetString("TipText_newTask", resourceCulture);
            }
        }
        
        public static string TipText_newTasks {
            get {
                return ResourceManager.GetString("TipText_newTasks", resourceCulture);
            }
        }
        
        public static string ToolTip_CompactAlarmDetails {
            get {
                return ResourceManager.GetString("ToolTip_CompactAlarmDetails", resourceCulture);
            }
        }
        
        public static string ToolTip_DelegateTask {
            get {
                return ResourceManager.GetString("ToolTip_DelegateTask", resourceCulture);
            }
        }
        
        public static string ToolTip_DeleteTask {
            get {
                return ResourceManager.GetString("ToolTip_DeleteTask", resourceCulture);
            }
        }
        
        public static string ToolTip_DuplicateTask {
            get {
                return ResourceManager.GetString("ToolTip_DuplicateTask", resourceCulture);
            }
        }
        
        public static string ToolTip_EditCategories {
            get {
                return ResourceManager.GetString("ToolTip_EditCategories", resourceCulture);
            }
        }
        
        public static string ToolTip_HideTaskDetails {
            get {
                return ResourceManager.GetString("ToolTip_HideTaskDetails", resourceCulture);
            }
        }
        
        public static string ToolTip_NewTask {
            get {
                return ResourceManager.GetString("ToolTip_NewTask", resourceCulture);
            }
        }
        
        public static string ToolTip_Pin {
            get {
                return ResourceManager.GetString("ToolTip_Pin", resourceCulture);
            }
        }
        
        public static string ToolTip_Refresh {
            get {
                return ResourceManager.GetString("ToolTip_Refresh", resourceCulture);
            }
        }
        
        public static string ToolTip_RepeatTask {
            get {
                return ResourceManager.GetString("ToolTip_RepeatTask", resourceCulture);
            }
        }
        
        public static string ToolTip_SaveTask {
            get {
                return ResourceManager.GetString("ToolTip_SaveTask", resourceCulture);
            }
        }
        
        public static string ToolTip_SelectCurrentUser {
            get {
                return ResourceManager.GetString("ToolTip_SelectCurrentUser", resourceCulture);
            }
        }
        
        public static string ToolTip_ShowInvalidAlarms {
            get {
                return ResourceManager.GetString("ToolTip_ShowInvalidAlarms", resourceCulture);
            }
        }
        
        public static string ToolTip_ShowRemindWindow {
            get {
                return ResourceManager.GetString("ToolTip_ShowRemindWindow", resourceCulture);
            }
        }
        
        public static string ToolTip_ShowTaskDetails {
            get {
                return ResourceManager.GetString("ToolTip_ShowTaskDetails", resourceCulture);
            }
        }
        
        public static string ToolTip_TaskDetails {
            get {
                return ResourceManager.GetString("ToolTip_TaskDetails", resourceCulture);
            }
        }
        
        public static string ToolTip_TransferToOutlook {
            get {
                return ResourceManager.GetString("ToolTip_TransferToOutlook", resourceCulture);
            }
        }
        
        public static string ToolTip_Unpin {
            get {
                return ResourceManager.GetString("ToolTip_Unpin", resourceCulture);
            }
        }
        
        public static string UpcomingTasks_All {
            get {
                return ResourceManager.GetString("UpcomingTasks_All", resourceCulture);
            }
        }
        
        public static string UpcomingTasks_NextMonth {
            get {
                return ResourceManager.GetString("UpcomingTasks_NextMonth", resourceCulture);
            }
        }
        
        public static string UpcomingTasks_NextWeek {
            get {
                return ResourceManager.GetString("UpcomingTasks_NextWeek", resourceCulture);
            }
        }
        
        public static string UpcomingTasks_Today {
            get {
                return ResourceManager.GetString("UpcomingTasks_Today", resourceCulture);
            }
        }
        
        public static string UpcomingTasks_Until {
            get {
                return ResourceManager.GetString("UpcomingTasks_Until", resourceCulture);
            }
        }
        
        public static string UserSettings {
            get {
                return ResourceManager.GetString("UserSettings", resourceCulture);
            }
        }
        
        public static string Watermark_EnterDate {
            get {
                return ResourceManager.GetString("Watermark_EnterDate", resourceCulture);
            }
        }
        
        public static string WindowTitle_EditCategories {
            get {
                return ResourceManager.GetString("WindowTitle_EditCategories", resourceCulture);
            }
        }
        
        public static string WindowTitle_NewTaskFromTemplate {
            get {
                return ResourceManager.GetString("WindowTitle_NewTaskFromTemplate", resourceCulture);
            }
        }
        
        public static string WindowTitle_Reminder {
            get {
                return ResourceManager.GetString("WindowTitle_Reminder", resourceCulture);
            }
        }
        
        public static string WindowView_Compact {
            get {
                return ResourceManager.GetString("WindowView_Compact", resourceCulture);
            }
        }
        
        public static string WindowView_Normal {
            get {
                return ResourceManager.GetString("WindowView_Normal", resourceCulture);
            }
        }
    }
}
