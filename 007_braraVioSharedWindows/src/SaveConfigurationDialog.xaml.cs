/*
 * Runs a modal dialog that is bound to itself, where the user picks a target path and confirms or
 * cancels, which closes the window with DialogResult true or false. Changing ConfigurationFile
 * recomputes FileExists, and that change and changes to the three boolean flags call
 * CommandManager.InvalidateRequerySuggested. The RequerySuggested handler then raises
 * CanExecuteChanged on each RelayCommand. Save is enabled only for a non-empty path that does not
 * exist yet or has OverwriteExisting set. With SaveExisting, Save first copies an existing file to
 * a "_bak" sibling. The chosen path is reported through ConfigurationFile.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Input;
using Microsoft.Win32;
using braraVio.Common.Windows.Input;
using braraVio.Data.Shared;
using braraVio.Shared.Windows.Behaviors;
using braraVio.Shared.Windows.Properties;


namespace braraVio.Shared.Windows
{
  /// <summary>
  /// Interaction logic for SaveConfigurationDialog.xaml
  /// </summary>
  public partial class SaveConfigurationDialog
  {
    #region Initialization

    #region constructor

    public SaveConfigurationDialog()
    {
      // SourceInitialized fires once the window handle exists, which is the earliest point at
      // which the system menu can be hidden.
      SourceInitialized += (sender, args) => WindowBehaviors.HideSystemMenu(this);

      // Binding to itself lets the XAML resolve the dependency properties and commands below
      // without a separate view model.
      DataContext = this;

      // The commands are get-only properties with no change notification, so they must exist
      // before InitializeComponent evaluates the bindings.
      CancelCommand = new RelayCommand(Execute_CancelCommand);
      FolderCommand = new RelayCommand(Execute_FolderCommand, CanExecute_FolderCommand);
      SaveCommand = new RelayCommand(Execute_SaveCommand, CanExecute_SaveCommand);

      InitializeComponent();

      // RelayCommand does not listen to WPF requery on its own, so this subscription is what
      // refreshes the buttons' enabled state.
      CommandManager.RequerySuggested += CommandManager_OnRequerySuggested;
    }

    #endregion

    #endregion

    #region dependency properties

    /// <summary>
    /// Models an absolute filename
    /// </summary>
    public string ConfigurationFile
    {
      get { return (string) GetValue(ConfigurationFileProperty); }
      set { SetValue(ConfigurationFileProperty, value); }
    }
    public static readonly DependencyProperty ConfigurationFileProperty = DependencyProperty.Register(
      "ConfigurationFile", typeof(string), typeof(SaveConfigurationDialog), new PropertyMetadata(null,
        (sender, args) =>
        {
          // The callback is static, so the dialog instance is recovered from the sender.
          if (!(sender is SaveConfigurationDialog saveDlg)) return;
          // A null or non-string value gives false, so FileExists is only true for a path that
          // currently exists on disk.
          saveDlg.FileExists = args.NewValue is string filename && File.Exists(filename);
          CommandManager.InvalidateRequerySuggested();
        }));

    public bool FileExists
    {
      get { return (bool) GetValue(FileExistsProperty); }
      set { SetValue(FileExistsProperty, value); }
    }
    public static readonly DependencyProperty FileExistsProperty = DependencyProperty.Register(
      "FileExists", typeof(bool), typeof(SaveConfigurationDialog), new PropertyMetadata(false));

    public bool OverwriteExisting
    {
      get { return (bool) GetValue(OverwriteExistingProperty); }
      set { SetValue(OverwriteExistingProperty, value); }
    }
    /// <summary>
    /// SaveCommand's CanExecute reads OverwriteExisting, so each toggle must trigger a requery to
    /// enable or disable Save.
    /// </summary>
    public static readonly DependencyProperty OverwriteExistingProperty = DependencyProperty.Register(
      "OverwriteExisting", typeof(bool), typeof(SaveConfigurationDialog),
      new PropertyMetadata(false, (sender, args) => { CommandManager.InvalidateRequerySuggested(); }));

    public bool SaveExisting
    {
      get { return (bool) GetValue(SaveExistingProperty); }
      set { SetValue(SaveExistingProperty, value); }
    }
    public static readonly DependencyProperty SaveExistingProperty = DependencyProperty.Register(
      "SaveExisting", typeof(bool), typeof(SaveConfigurationDialog),
      new PropertyMetadata(false, (sender, args) => { CommandManager.InvalidateRequerySuggested(); }));

    public bool UseNewConfiguration
    {
      get { return (bool) GetValue(UseNewConfigurationProperty); }
      set { SetValue(UseNewConfigurationProperty, value); }
    }
    public static readonly DependencyProperty UseNewConfigurationProperty = DependencyProperty.Register(
      "UseNewConfiguration", typeof(bool), typeof(SaveConfigurationDialog),
      new PropertyMetadata(false, (sender, args) => { CommandManager.InvalidateRequerySuggested(); }));

    #endregion

    #region explicit members

    #region command members

    /// <summary>
    /// RelayCommand that when invoked aborts the dialog
    /// </summary>
    public ICommand CancelCommand { get; }

    /// <summary>
    /// RelayCommand that when invoked opens the FileDialog
    /// </summary>
    public ICommand FolderCommand { get; }

    /// <summary>
    /// RelayCommand that when invoked saves current configuration
    /// </summary>
    public ICommand SaveCommand { get; }

    #endregion

    #endregion

    #region event handler

    /// <summary>
    /// Setting DialogResult only works when the window was shown with ShowDialog. Otherwise WPF
    /// throws InvalidOperationException.
    /// </summary>
    private void Execute_CancelCommand(object obj)
    {
      DialogResult = false;
      Close();
    }

    /// <summary>
    /// Browsing needs a seed path. With an empty ConfigurationFile the folder button stays
    /// disabled.
    /// </summary>
    private bool CanExecute_FolderCommand(object arg)
    {
      return !string.IsNullOrEmpty(ConfigurationFile);
    }

    private void Execute_FolderCommand(object obj)
    {
      // CheckFileExists is false so a new file name can be typed. For "C:\" GetDirectoryName
      // returns null and the default folder is used, but for a bare "cfg.odbx" it returns "", so
      // no fallback applies.
      var dlg = new OpenFileDialog
      {
        CheckFileExists = false,
        FileName = ConfigurationFile,
        Filter = Properties.Resources.Text_OdbxFilepathFilter,
        InitialDirectory = Path.GetDirectoryName(ConfigurationFile) ?? SystemConstants.OdbxDefaultFolder,
        Multiselect = false,
        ReadOnlyChecked = true,
        Title = Properties.Resources.Caption_SaveConfigFile
      };

      // A cancelled or closed file dialog leaves the current path untouched.
      if (!dlg.ShowDialog().GetValueOrDefault()) return;
      // SetCurrentValue keeps any binding on ConfigurationFile alive and still runs the change
      // callback that updates FileExists.
      SetCurrentValue(ConfigurationFileProperty, dlg.FileName);
    }

    /// <summary>
    /// For example, an existing "cfg.odbx" with OverwriteExisting false disables Save, and the same
    /// file with the flag set enables it.
    /// </summary>
    private bool CanExecute_SaveCommand(object arg)
    {
      return !string.IsNullOrEmpty(ConfigurationFile) &&
             (!File.Exists(ConfigurationFile) || OverwriteExisting);
    }

    private void Execute_SaveCommand(object obj)
    {
      // The suffix is appended after the extension, so "C:\cfg\x.odbx" is copied to
      // "C:\cfg\x.odbx_bak".
      if (SaveExisting && File.Exists(ConfigurationFile))
      {
        var newFilepath = ConfigurationFile + "_bak";
        // File.Copy with overwrite replaces an earlier backup of that name; no backup is made
        // when the source file does not exist.
        File.Copy(ConfigurationFile, newFilepath, true);
      }

      DialogResult = true;
      Close();
    }

    /// <summary>
    /// Raising the event on all three commands makes the bound controls call CanExecute again.
    /// </summary>
    private void CommandManager_OnRequerySuggested(object sender, EventArgs e)
    {
      (CancelCommand as RelayCommand)?.OnCanExecuteChanged();
      (FolderCommand as RelayCommand)?.OnCanExecuteChanged();
      (SaveCommand as RelayCommand)?.OnCanExecuteChanged();
    }

    #endregion
  }
}
