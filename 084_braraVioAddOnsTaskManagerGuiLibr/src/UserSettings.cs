/*
 * A plain snapshot of the task manager GUI settings, built from the library's Settings.Default
 * plus a caller-supplied grid layout string. SerializeToString turns the snapshot into XML with
 * XmlSerializer, and the parameterless constructor lets XmlSerializer create an empty instance to
 * fill when reading it back.
 */
using System;
using System.Windows;

using braraVio.AddOns.TaskManager.Model;
using GuiLibProperties = braraVio.AddOns.TaskManager.Gui.Library.Properties;
using System.IO;
using Telerik.Windows.Controls.GridView;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
  //-----------------------------------------------------------
  // user setting class 
  //-----------------------------------------------------------
  public class UserSettings
  {
    /// <summary>
    /// XmlSerializer needs a public parameterless constructor; this one leaves every property at
    /// its default.
    /// </summary>
    public UserSettings()
    {
      return;
    }

    /// <summary>
    /// Copies each stored setting from Settings.Default; only IsoDataGridTasks comes from the
    /// caller.
    /// </summary>
    public UserSettings(string isoDataGridTasks)
    {
      ShowUserTasks = GuiLibProperties.Settings.Default.ShowUserTasks;
      SelectedTask = GuiLibProperties.Settings.Default.SelectedTask;
      RemindWindowGeometry = GuiLibProperties.Settings.Default.RemindWindowGeometry;
      TaskDetailsHeight = GuiLibProperties.Settings.Default.TaskDetailsHeight;
      CompactAlarmDetails = GuiLibProperties.Settings.Default.CompactAlarmDetails;
      NormalWindowGeometry = GuiLibProperties.Settings.Default.NormalWindowGeometry;
      CompactWindowGeometry = GuiLibProperties.Settings.Default.CompactWindowGeometry;

      Profile = GuiLibProperties.Settings.Default.Profile;

      // settings for show/hide ribbon and quick access toolbar
      RibbonIsMinimized = GuiLibProperties.Settings.Default.RibbonIsMinimized;
      RibbonQuickAccessToolBar = GuiLibProperties.Settings.Default.RibbonQuickAccessToolBar;
      ShowRibbonQuickAccessToolBarOnTop = GuiLibProperties.Settings.Default.ShowRibbonQuickAccessToolBarOnTop;
      RibbonIsMinimizedCompactView = GuiLibProperties.Settings.Default.RibbonIsMinimizedCompactView;
      RibbonQuickAccessToolBarCompactView = GuiLibProperties.Settings.Default.RibbonQuickAccessToolBarCompactView;
      ShowRibbonQuickAccessToolBarOnTopCompactView = GuiLibProperties.Settings.Default.ShowRibbonQuickAccessToolBarOnTopCompactView;

      NotifyInvalidAlarms = GuiLibProperties.Settings.Default.NotifyInvalidAlarms;
      IsoDataGridTasks = isoDataGridTasks;
    }
    
    public string SerializeToString()
    {
      // Serializing into a StringWriter makes the XML declaration say utf-16, because StringWriter
      // reports UTF-16 encoding.
      System.Xml.Serialization.XmlSerializer xmlSer = new System.Xml.Serialization.XmlSerializer(typeof(UserSettings));
      using(StringWriter writer = new StringWriter())
      {
        xmlSer.Serialize(writer, this);
        return writer.ToString();
      }
    }

    public bool ShowUserTasks { get; set; }
    public Guid SelectedTask { get; set; }
    public string RemindWindowGeometry { get; set; }
    /// <summary>
    /// GridLength is a WPF struct with no writable public members, so its XML form is the
    /// "Auto"/"*" text used in XAML, written through TaskDetailsHeightText.
    /// </summary>
    [System.Xml.Serialization.XmlIgnore]
    public GridLength TaskDetailsHeight { get; set; }
    /// <summary>
    /// Converts with the invariant culture, e.g. "Auto", "2*" or "120"; an empty or null value
    /// leaves TaskDetailsHeight unchanged.
    /// </summary>
    [System.Xml.Serialization.XmlElement("TaskDetailsHeight")]
    public string TaskDetailsHeightText
    {
      get { return new GridLengthConverter().ConvertToInvariantString(TaskDetailsHeight); }
      set { if(!string.IsNullOrEmpty(value)) TaskDetailsHeight = (GridLength)new GridLengthConverter().ConvertFromInvariantString(value); }
    }
    public bool CompactAlarmDetails { get; set; }
    public string NormalWindowGeometry { get; set; }
    public string CompactWindowGeometry { get; set; }
    public string Profile { get; set; }

    public bool RibbonIsMinimized { get; set; }
    public string RibbonQuickAccessToolBar { get; set; }
    public bool ShowRibbonQuickAccessToolBarOnTop { get; set; }

    public bool RibbonIsMinimizedCompactView { get; set; }
    public string RibbonQuickAccessToolBarCompactView { get; set; }
    public bool ShowRibbonQuickAccessToolBarOnTopCompactView { get; set; }

    public bool NotifyInvalidAlarms { get; set; }
    /// <summary>
    /// Holds whatever grid layout text the caller passed to the constructor and is serialized
    /// as-is.
    /// </summary>
    public string IsoDataGridTasks { get; set; }
  }
}
