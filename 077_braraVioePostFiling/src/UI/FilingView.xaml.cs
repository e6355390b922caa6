/*
 * Code-behind for the filing view. A selection change marks selection objects; when the chosen
 * item's source has a next step, the sender and that step are stored and a 400 ms delay timer is
 * touched. When the timer fires, the step's container is scrolled into view inside the nearest
 * ancestor named StackItemsControl, on the dispatcher thread. On load a storyboard resource is
 * handed to the data context, and each change to its Steps scrolls to the end.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.Practices.ServiceLocation;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Contexts;

namespace braraVio.ePost.Filing.UI
{
  // <summary>
  // Interaction logic for FilingView.xaml
  // </summary>
  public partial class FilingView : UserControl
  {
    #region Constructors

    public FilingView()
    {
      InitializeComponent();
      // In the designer the constructor stops here, so no timer is created.
      if (DesignerProperties.GetIsInDesignMode(this))
      {
        return;
      }
      _delayTimer = new DelayTimer(TimeSpan.FromMilliseconds(400d));
      _delayTimer.Elapsed += OnDelayTimerElapsed;
    }

    #endregion Constructors

    #region Properties

    internal FilingContext FilingContext => (FilingContext)DataContext;

    public object CurrentSender { get; set; }

    public object CurrentItem { get; set; }
    #endregion Properties

    #region Methods

    private void OnDelayTimerElapsed(object sender, EventArgs e)
    {
      var dispatcher = ServiceLocator.Current.GetInstance<IDispatcherService>();
      if (dispatcher.IsInvokeRequired)
      {
        // Re-enters this handler on the dispatcher thread, where the else branch performs the
        // scroll.
        dispatcher.InvokeAsync(() => OnDelayTimerElapsed(sender, e));
      }
      else
        ScrollStackObjectIntoView(CurrentSender, CurrentItem);
    }

    public void OnSelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      // A change with no added items returns here, before any removed items are cleared.
      if (e.AddedItems.Count == 0)
        return;

      foreach (var item in e.AddedItems.OfType<SelectionObject>())
      {
        item.IsSelected = true;
      }
      foreach (var item in e.RemovedItems.OfType<SelectionObject>())
      {
        item.IsSelected = false;
      }

      var selectionSource = e.AddedItems[0] as ISelectionSource;
      if (selectionSource == null)
        return;

      var src = selectionSource.Source;
      var nextStep = src.Next;
      if (nextStep == null)
      {
        return;
      }

      // Both values are read when the timer elapses, so a later selection made before then
      // replaces them.
      CurrentSender = sender;
      CurrentItem = nextStep;
      _delayTimer.Touch();
    }

    private static void ScrollStackObjectIntoView(object sender, object item)
    {
      DependencyObject parent = (DependencyObject)sender;
      while (true)
      {
        parent = VisualTreeHelper.GetParent(parent);

        if (parent == null)
          break;

        var itemsControl = parent as ItemsControl;
        // Skips every ancestor that is not an ItemsControl with that name; the first match ends
        // the walk whether or not a container exists for the item.
        if (itemsControl == null || itemsControl.Name != "StackItemsControl")
          continue;

        var fe = (FrameworkElement)itemsControl.ItemContainerGenerator.ContainerFromItem(item);
        fe?.BringIntoView();
        break;
      }
    }

    private void DockPanel_Loaded(object sender, RoutedEventArgs e)
    {
      if (DataContext == null)
        return;

      // Get the storyboard from the resources and set it on the data context via reflection

      var prop = DataContext.GetType().GetProperty("FillingStoryBoard");
      var stackPanel = sender as DockPanel;

      var storyboard = stackPanel.Resources["ControlSwapStoryboard"];
      prop.SetValue(DataContext, storyboard);
    }

    private void DockPanel_Loaded_1(object sender, RoutedEventArgs e)
    {

    }

    private void FilingView_OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
    {
      if (FilingContext == null)
        return;
      
      // Subscribes to the new context's Steps each time the data context changes.
      FilingContext.Steps.CollectionChanged += Steps_CollectionChanged;
    }

    private void Steps_CollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
    {
      ScrollViewer.ScrollToEnd();
    }

    #endregion Methods

    private readonly DelayTimer _delayTimer;
  }
}
