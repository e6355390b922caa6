using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;

namespace braraVio.AddOns.TaskManager.Gui.Library.Properties
{
  [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
  [DebuggerNonUserCode]
  internal class Resources
  {
    #region Private fields

    private static ResourceManager resourceMan;
    private static CultureInfo resourceCulture;

    #endregion Private fields

    #region Construction

    internal Resources()
    {
    }

    #endregion Construction

    #region Internal properties

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    internal static ResourceManager ResourceManager
    {
      get
      {
        if (resourceMan == null)
        {
          resourceMan = new ResourceManager("braraVio.AddOns.TaskManager.Gui.Library.Properties.Resources", typeof(Resources).Assembly);
        }

        return resourceMan;
      }
    }

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    internal static CultureInfo Culture
    {
      get
      {
        return resourceCulture;
      }
      set
      {
        resourceCulture = value;
      }
    }

    internal static Bitmap _default
    {
      get { return (Bitmap)ResourceManager.GetObject("_default", resourceCulture); }
    }

    internal static Bitmap Critical
    {
      get { return (Bitmap)ResourceManager.GetObject("Critical", resourceCulture); }
    }

    internal static Bitmap Delete
    {
      get { return (Bitmap)ResourceManager.GetObject("Delete", resourceCulture); }
    }

    internal static Bitmap Delete_grau
    {
      get { return (Bitmap)ResourceManager.GetObject("Delete_grau", resourceCulture); }
    }

    internal static Bitmap delete1
    {
      get { return (Bitmap)ResourceManager.GetObject("delete1", resourceCulture); }
    }

    internal static Bitmap duplicate
    {
      get { return (Bitmap)ResourceManager.GetObject("duplicate", resourceCulture); }
    }

    internal static Bitmap Duplicate1
    {
      get { return (Bitmap)ResourceManager.GetObject("Duplicate1", resourceCulture); }
    }

    internal static Bitmap Duplicate1_grau
    {
      get { return (Bitmap)ResourceManager.GetObject("Duplicate1_grau", resourceCulture); }
    }

    internal static Bitmap Edit
    {
      get { return (Bitmap)ResourceManager.GetObject("Edit", resourceCulture); }
    }

    internal static Bitmap Edit_grau
    {
      get { return (Bitmap)ResourceManager.GetObject("Edit_grau", resourceCulture); }
    }

    internal static Bitmap Erledigt
    {
      get { return (Bitmap)ResourceManager.GetObject("Erledigt", resourceCulture); }
    }

    internal static Bitmap New_gelb
    {
      get { return (Bitmap)ResourceManager.GetObject("New_gelb", resourceCulture); }
    }

    internal static Bitmap New_gelb_grau
    {
      get { return (Bitmap)ResourceManager.GetObject("New_gelb_grau", resourceCulture); }
    }

    internal static Bitmap new1
    {
      get { return (Bitmap)ResourceManager.GetObject("new1", resourceCulture); }
    }

    internal static Bitmap orgTodo
    {
      get { return (Bitmap)ResourceManager.GetObject("orgTodo", resourceCulture); }
    }

    internal static Icon orgTodo1
    {
      get { return (Icon)ResourceManager.GetObject("orgTodo1", resourceCulture); }
    }

    internal static Bitmap PrioGreen
    {
      get { return (Bitmap)ResourceManager.GetObject("PrioGreen", resourceCulture); }
    }

    internal static Bitmap PrioRed
    {
      get { return (Bitmap)ResourceManager.GetObject("PrioRed", resourceCulture); }
    }

    internal static Bitmap PrioYellow
    {
      get { return (Bitmap)ResourceManager.GetObject("PrioYellow", resourceCulture); }
    }

    internal static Bitmap Save
    {
      get { return (Bitmap)ResourceManager.GetObject("Save", resourceCulture); }
    }

    internal static Bitmap Savegelb
    {
      get { return (Bitmap)ResourceManager.GetObject("Savegelb", resourceCulture); }
    }

    internal static Bitmap Savegelb_grau
    {
      get { return (Bitmap)ResourceManager.GetObject("Savegelb_grau", resourceCulture); }
    }

    #endregion Internal properties
  }
}
