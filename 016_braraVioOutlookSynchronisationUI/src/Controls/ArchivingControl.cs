/*
 * Hosts a WPF FilingView inside a Windows Forms UserControl through an ElementHost and exposes it
 * through IArchivingControl. The instance factory builds the FilingView before the constructor
 * assigns the filing context, whose setter makes the context the view's DataContext.
 * InitializeComponent then docks the view so it fills the control.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Exceptions;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Controls
{
  internal class ArchivingControl
    : UserControl, IArchivingControl<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>, ISynchronizeInvoke
  {
    #region Properties

    private Message _lastMessage;
    private readonly FilingView _filingView;
    private IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> _filingContext;
    private IContainer components;
    private ElementHost elementHost2;

    public IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> FilingContext
    {
      get => _filingContext;
      set
      {
        // Assigning the same context again does nothing, so the view's DataContext is not reset.
        if (Equals(_filingContext, value)) return;

        _filingContext = value;
        _filingView.DataContext = _filingContext;
      }
    }
    #endregion Properties

    #region Create

    public ArchivingControl
      (IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext,
       API.Interfaces.Services.Factories.IInstanceFactory factory)
    {
      // The view must exist before FilingContext is assigned, because the setter writes the view's
      // DataContext.
      _filingView = factory.Create<FilingView>();
      FilingContext = filingContext;

      InitializeComponent();
    }

    #endregion Create

    /// <summary>
    /// The explicit interface members forward to the Forms Visible and BeginInvoke, so code holding
    /// only the interface can show or hide the control and marshal work onto its UI thread.
    /// </summary>
    bool IArchivingControl<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>.Visible
    {
      get => Visible;
      set => Visible = value;
    }

    IAsyncResult IArchivingControl<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>.BeginInvoke
      (Delegate method)
    {
      return BeginInvoke(method);
    }

    #region WndProc chain

    public override bool PreProcessMessage
      (ref Message msg)
    {
      // Keeps a copy of each message seen during preprocessing, then passes it on unchanged.
      _lastMessage = msg;
      return base.PreProcessMessage(ref msg);
    }
    #endregion WndProc chain

    protected override void Dispose
      (bool disposing)
    {
    }

    /// <summary>
    /// The ElementHost takes _filingView as its child and fills the control, which is why the view
    /// is created before this runs.
    /// </summary>
    private void InitializeComponent()
    {
      elementHost2 = new ElementHost();
      SuspendLayout();
      components = new System.ComponentModel.Container();

      elementHost2.Dock = DockStyle.Fill;
      elementHost2.Location = new System.Drawing.Point(0, 0);
      elementHost2.Name = "elementHost2";
      elementHost2.Size = new System.Drawing.Size(417, 396);
      elementHost2.TabIndex = 0;
      elementHost2.Text = "elementHost2";
      elementHost2.Child = _filingView;

      AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      AutoScaleMode = AutoScaleMode.Font;
      Controls.Add(elementHost2);
      Name = "ArchivingControl";
      Size = new System.Drawing.Size(417, 396);
      ResumeLayout(false);
    }
  }
}
