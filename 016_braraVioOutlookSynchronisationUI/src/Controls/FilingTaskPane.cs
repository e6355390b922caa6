/*
 * Provides the Windows Forms content of the add-in's custom task pane and switches between the
 * archiving control and a missing-licence control. The pane object and the add-in arrive after
 * construction through SetCostumTaskPane and SetAddin. IsPaneVisible, PaneWidth, ShowPane,
 * HidePane and GetActiveExplorerHandle use those, so both must be set before these are called. The
 * constructor already places the archiving control through Initialize, and ShowPane places it
 * again when the add-in reports that it moved the pane.
 */
using System;
using System.Windows.Forms;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.Common.Exceptions;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using System.Drawing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using Microsoft.Office.Tools;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Controls
{
  internal class FilingTaskPane
    : UserControl, IFilingTaskPane, IInitializable
  {
    #region Field(s)

    private IThisAddIn? _addin;
    private CustomTaskPane? _outlookTaskPane;
    private readonly IArchivingControl<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>
      _archivingControl;

    private readonly IMissingLicenceControl _missingLicenceControl;
    private readonly IDispatcherService _dispatcherService;
    private System.ComponentModel.IContainer components;

    #endregion Field(s)

    #region IFilingTaskPane implementation

    public bool IsPaneVisible
    {
      get
      {
        // A pane that is not in the active explorer counts as hidden, even if its own Visible flag
        // is true.
        if (!_addin.IsPaneInActiveExplorer()) return false;
        return _outlookTaskPane is not null && _outlookTaskPane.Visible;
      }
    }

    public int PaneWidth
    {
      get => _outlookTaskPane.Width;
      set => _outlookTaskPane.Width = value;
    }

    #endregion IFilingTaskPane implementation

    #region Create

    public FilingTaskPane
      (IArchivingControl<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> archivingControl,
       IMissingLicenceControl missingLicenceControl,
       IDispatcherService dispatcherService)
    {
      _archivingControl = archivingControl;
      _missingLicenceControl = missingLicenceControl;
      _dispatcherService = dispatcherService;
      InitializeComponent();

      // Puts the archiving control in place immediately, so a newly built pane shows it without a
      // ShowPane call.
      Initialize();
    }

    #endregion Create

    #region CustomTaskPane behaviour

    public void SetCostumTaskPane
      (CustomTaskPane pane)
    {
      _outlookTaskPane = pane;
    }

    public CustomTaskPane? GetCustomTaskPane()
    {
      return _outlookTaskPane;
    }

    public void SetAddin
      (IThisAddIn thisAddIn)
    {
      _addin = thisAddIn;
    }


    public void ShowPane()
    {
      // On Pane shown event not reliable. Windows gets recreated
      if (_addin.MovePaneToActiveExplorer())
      {
        // The content is rebuilt only when MovePaneToActiveExplorer returns true; otherwise the
        // current controls are kept.
        InitializeLayout();
      }

      // The pane is made visible in both cases, after any move has happened.
      _outlookTaskPane.Visible = true;
    }

    public void HidePane()
    {
      _outlookTaskPane.Visible = false;
    }

    public IntPtr GetActiveExplorerHandle()
    {
      return _addin.GetActiveExplorerHandle();
    }
    #endregion CustomTaskPane behaviour

    #region Layout

    public void InitializeLayout()
    {
      SuspendLayout();

      var control = _archivingControl;
      control.Dock = DockStyle.Fill;
      control.Visible = true;
      // Clearing first leaves a single child, which also removes the missing-licence control if it
      // was showing.
      this.Controls.Clear();
      // The interface instance is added as a Forms Control, so an implementation must derive from
      // Control to appear in the pane.
      this.Controls.Add(control as Control);

      ResumeLayout();
    }

    #endregion Layout

    #region TaskPane Message handling

    public void NotifyLicenceMissing()
    {
      SuspendLayout();

      // The same swap as InitializeLayout but with the missing-licence control; a later
      // InitializeLayout, or a ShowPane after a move, switches back.
      var control = _missingLicenceControl as UserControl;
      control.Dock = DockStyle.Fill;
      control.Visible = true;
      this.Controls.Clear();
      this.Controls.Add(control);

      ResumeLayout();
    }

    #endregion TaskPane Message handling

    #region TryInitialize
    public void Initialize()
    {
      InitializeLayout();
    }
    #endregion TryInitialize

    protected override void Dispose(bool disposing)
    {
    }

    private void InitializeComponent()
    {
      SuspendLayout();

      AutoScaleDimensions = new SizeF(6F, 13F);
      AutoScaleMode = AutoScaleMode.Font;
      AutoScroll = true;
      MinimumSize = new Size(200, 0);
      Name = "ArchivingTaskPane";
      Size = new Size(580, 700);
      ResumeLayout(false);
    }
  }
}
