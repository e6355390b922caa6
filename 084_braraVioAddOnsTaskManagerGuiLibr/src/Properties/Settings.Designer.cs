using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Configuration;
using System.Diagnostics;
using System.Windows;

namespace braraVio.AddOns.TaskManager.Gui.Library.Properties
{
  [GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.8.0.0")]
  internal sealed class Settings : ApplicationSettingsBase
  {
    #region Private fields

    private static Settings defaultInstance = (Settings)SettingsBase.Synchronized(new Settings());

    #endregion Private fields

    #region Public properties

    public static Settings Default
    {
      get
      {
        return defaultInstance;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("True")]
    public bool ShowUserTasks
    {
      get
      {
        return (bool)this["ShowUserTasks"];
      }
      set
      {
        this["ShowUserTasks"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("00000000-0000-0000-0000-000000000000")]
    public Guid SelectedTask
    {
      get
      {
        return (Guid)this["SelectedTask"];
      }
      set
      {
        this["SelectedTask"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("")]
    public string RemindWindowGeometry
    {
      get
      {
        return (string)this["RemindWindowGeometry"];
      }
      set
      {
        this["RemindWindowGeometry"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("198")]
    public GridLength TaskDetailsHeight
    {
      get
      {
        return (GridLength)this["TaskDetailsHeight"];
      }
      set
      {
        this["TaskDetailsHeight"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("False")]
    public bool CompactAlarmDetails
    {
      get
      {
        return (bool)this["CompactAlarmDetails"];
      }
      set
      {
        this["CompactAlarmDetails"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("")]
    public string NormalWindowGeometry
    {
      get
      {
        return (string)this["NormalWindowGeometry"];
      }
      set
      {
        this["NormalWindowGeometry"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("193|125|342|600|Normal")]
    public string CompactWindowGeometry
    {
      get
      {
        return (string)this["CompactWindowGeometry"];
      }
      set
      {
        this["CompactWindowGeometry"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("Normal")]
    public string Profile
    {
      get
      {
        return (string)this["Profile"];
      }
      set
      {
        this["Profile"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("False")]
    public bool RibbonIsMinimized
    {
      get
      {
        return (bool)this["RibbonIsMinimized"];
      }
      set
      {
        this["RibbonIsMinimized"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("")]
    public string RibbonQuickAccessToolBar
    {
      get
      {
        return (string)this["RibbonQuickAccessToolBar"];
      }
      set
      {
        this["RibbonQuickAccessToolBar"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("True")]
    public bool ShowRibbonQuickAccessToolBarOnTop
    {
      get
      {
        return (bool)this["ShowRibbonQuickAccessToolBarOnTop"];
      }
      set
      {
        this["ShowRibbonQuickAccessToolBarOnTop"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("False")]
    public bool RibbonIsMinimizedCompactView
    {
      get
      {
        return (bool)this["RibbonIsMinimizedCompactView"];
      }
      set
      {
        this["RibbonIsMinimizedCompactView"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("")]
    public string RibbonQuickAccessToolBarCompactView
    {
      get
      {
        return (string)this["RibbonQuickAccessToolBarCompactView"];
      }
      set
      {
        this["RibbonQuickAccessToolBarCompactView"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("True")]
    public bool ShowRibbonQuickAccessToolBarOnTopCompactView
    {
      get
      {
        return (bool)this["ShowRibbonQuickAccessToolBarOnTopCompactView"];
      }
      set
      {
        this["ShowRibbonQuickAccessToolBarOnTopCompactView"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("True")]
    public bool NotifyInvalidAlarms
    {
      get
      {
        return (bool)this["NotifyInvalidAlarms"];
      }
      set
      {
        this["NotifyInvalidAlarms"] = value;
      }
    }

    [UserScopedSetting]
    [DebuggerNonUserCode]
    [DefaultSettingValue("True")]
    public bool DefaultSettings
    {
      get
      {
        return (bool)this["DefaultSettings"];
      }
      set
      {
        this["DefaultSettings"] = value;
      }
    }

    #endregion Public properties

    #region Private methods

    private void SettingChangingEventHandler(object sender, SettingChangingEventArgs e)
    {
    }

    private void SettingsSavingEventHandler(object sender, CancelEventArgs e)
    {
    }

    #endregion Private methods
  }
}
