/*
 * Defines the application's shared routed commands once, in a static constructor, and exposes them
 * through static properties so that windows bind handlers and keys to the same command instances.
 */
using System.Windows.Input;

namespace braraVio.CRM.Attributes.Gui {
  internal static class DataCommands {
    static DataCommands() {
      // Each command gets display text, a name and this class as owner type; Ctrl+S triggers
      // applying attributes.
      var applyCommand = new RoutedUICommand("Apply attributes", "ApplyAttributes", typeof(DataCommands));
      applyCommand.InputGestures.Add(new KeyGesture(Key.S, ModifierKeys.Control));
      ApplyAttributes = applyCommand;
      ApplyToAllMarked = new RoutedUICommand("Apply to all marked attributes", "ApplyToAllMarked", typeof(DataCommands));

      var addAttribute = new RoutedUICommand("Add attribute", "AddAttribute", typeof(DataCommands));
      // Enter and Delete are unmodified keys, so they invoke these commands wherever a binding for
      // them is in scope and the key is not handled earlier.
      addAttribute.InputGestures.Add(new KeyGesture(Key.Enter));
      AddAttribute = addAttribute;
      var removeAttribute = new RoutedUICommand("Remove attribute", "RemoveAttribute", typeof(DataCommands));
      removeAttribute.InputGestures.Add(new KeyGesture(Key.Delete));
      RemoveAttribute = removeAttribute;

      var newSetCommand = new RoutedUICommand("New set", "NewSet", typeof(DataCommands));
      // Ctrl+N creates a new set; the commands after it have no key gesture of their own.
      newSetCommand.InputGestures.Add(new KeyGesture(Key.N, ModifierKeys.Control));
      NewSet = newSetCommand;
      UseSet = new RoutedUICommand("Use set", "UseSet", typeof(DataCommands));
      SaveSet = new RoutedUICommand("Save set", "SaveSet", typeof(DataCommands));
      DeleteSet = new RoutedUICommand("Delete set", "DeleteSet", typeof(DataCommands));
      Reset = new RoutedUICommand("Reset", "Reset", typeof(DataCommands));
      ShowLinkedRecord = new RoutedUICommand("Show linked record", "ShowLinkedRecord", typeof(DataCommands));
    }

    /// <summary>
    /// The private setters are used only by the static constructor, which runs before first access,
    /// so callers always see populated instances.
    /// </summary>
    public static RoutedUICommand ApplyAttributes { get; private set; }
    public static RoutedUICommand ApplyToAllMarked { get; private set; }
    public static RoutedUICommand AddAttribute { get; private set; }
    public static RoutedUICommand RemoveAttribute { get; private set; }
    public static RoutedUICommand NewSet { get; private set; }
    public static RoutedUICommand UseSet { get; private set; }
    public static RoutedUICommand SaveSet { get; private set; }
    public static RoutedUICommand DeleteSet { get; private set; }
    public static RoutedUICommand Reset { get; private set; }
    public static RoutedUICommand ShowLinkedRecord { get; private set; }


  }
}
