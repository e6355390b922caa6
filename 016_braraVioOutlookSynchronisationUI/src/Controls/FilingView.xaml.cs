/*
 * Code-behind for a filing view. Selection changes set IsSelected on the items. When the first
 * added item leads through Source.Next to an ISelectionStep, the sender and step are stored and
 * the 400 ms DelayTimer is touched. On Elapsed, the code moves to the UI thread and brings the
 * step's container into view inside the nearest ancestor ItemsControl named StackItemsControl. It
 * also scrolls to the end whenever the context's Steps change, and on load it hands a storyboard
 * resource to the DataContext.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Utilities.Timers;
using FilingContext = braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts.IFilingContext<braraVio.Outlook.Synchronisation.Models.DTO.Serialization.SearchCategory, braraVio.Outlook.Synchronisation.Models.DTO.Serialization.SearchConfiguration, braraVio.Outlook.Synchronisation.Models.DTO.Serialization.ImportConfiguration, braraVio.Outlook.Synchronisation.Models.DTO.Serialization.GroupInfo, braraVio.Outlook.Synchronisation.Models.DTO.Results.ItemCollectionChangedEventArgs>;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Controls
{
  public partial class FilingView
  {
    private readonly DelayTimer _delayTimer;
    private readonly IDispatcherService _dispatcherService;

    public FilingView(IDispatcherService dispatcherService)
    {
      _dispatcherService = dispatcherService;

      InitializeComponent();

      // In the designer the method returns here, so _delayTimer stays null.
      if (DesignerProperties.GetIsInDesignMode(this))
        return;

      _delayTimer = new DelayTimer(TimeSpan.FromMilliseconds(400));
      _delayTimer.Elapsed += OnDelayTimerElapsed;
    }

    /// <summary>
    /// The cast throws if DataContext is of another type; a null DataContext yields null.
    /// </summary>
    internal FilingContext FilingContext => (FilingContext)DataContext;
    public object CurrentSender { get; set; }
    public object CurrentItem { get; set; }

    public void OnSelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      // A change that only removes items returns here, leaving their IsSelected flags untouched.
      if (e.AddedItems.Count == 0)
        return;

      foreach (var addedItem in e.AddedItems.OfType<ISelectionObject>())
        addedItem.IsSelected = true;
      foreach (var removedItem in e.RemovedItems.OfType<ISelectionObject>())
        removedItem.IsSelected = false;

      if (!(e.AddedItems[0] is ISelectionSource selectionSource))
        return;
      if (!(selectionSource.Source.Next is ISelectionStep selectionStep))
        return;

      // Stored in properties because the Elapsed handler receives no selection arguments of its
      // own.
      CurrentSender = sender;
      CurrentItem = selectionStep;
      _delayTimer.Touch();
    }

    private void OnDelayTimerElapsed(object sender, EventArgs e)
    {
      // Elapsed can arrive off the UI thread, and WPF visuals may only be touched on their owner
      // thread, so the handler re-posts itself through the dispatcher.
      if (_dispatcherService.IsInvokeRequired)
      {
        _dispatcherService.InvokeAsync(() => OnDelayTimerElapsed(sender, e));
        return;
      }

      ScrollStackObjectIntoView(CurrentSender, CurrentItem);
    }

    private static void ScrollStackObjectIntoView(object sender, object item)
    {
      // The sender must be a DependencyObject or this cast throws.
      DependencyObject parent = (DependencyObject)sender;
      do
      {
        // Climbs one visual parent per pass, skipping other ancestors via continue. It stops at
        // the root or at the first StackItemsControl, even when no container is found there.
        parent = VisualTreeHelper.GetParent(parent);

        if (parent == null)
          break;
        if (!(parent is ItemsControl itemsControl) || itemsControl.Name != "StackItemsControl")
          continue;

        // ContainerFromItem gives null when the item has no generated container, and then nothing
        // is scrolled.
        FrameworkElement stackItemElement = (FrameworkElement)itemsControl.ItemContainerGenerator.ContainerFromItem(item);
	      if (stackItemElement != null)
		      stackItemElement.BringIntoView();

	      break;
      } while (true);
    }

    private void DockPanel_Loaded(object sender, RoutedEventArgs e)
    {
      if (DataContext == null)
        return;

      // Sets the DataContext's FillingStoryBoard property by reflection to the panel's
      // ControlSwapStoryboard resource, so the context type needs a public settable property with
      // that name.
      var propInfo = DataContext.GetType().GetProperty("FillingStoryBoard");
      var resource = (sender as System.Windows.Controls.DockPanel).Resources["ControlSwapStoryboard"];
      propInfo.SetValue(DataContext, resource);
    }

    private void DockPanel_Loaded_1(object sender, RoutedEventArgs e)
    {
    }

    private void FilingView_OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
    {
      if (FilingContext == null)
        return;

      // Subscribes to the new context's Steps, so any change to the step list scrolls the view.
      FilingContext.Steps.CollectionChanged += Steps_CollectionChanged;
    }

    private void Steps_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
    {
      // Runs for every kind of change, including removals and resets, not just additions.
      ScrollViewer.ScrollToEnd();
    }
  }
}
