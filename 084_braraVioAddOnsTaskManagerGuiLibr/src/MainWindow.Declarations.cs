/*
 * Declares MainWindow's class-wide logger and display-profile enum, plus plain serializable data
 * classes for quick access toolbar buttons. The collection is a typed list of those buttons, each
 * holding images, label, tooltip, key tip and a routed command given by name.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Timers;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Ribbon;
using System.Windows.Media;
using System.Xml.Serialization;
using log4net;
using braraVio.AddOns.TaskManager.Model;
using braraVio.AddOns.TaskManager.Repository;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    public partial class MainWindow
    {
        #region Constants
        /// <summary>
        /// Created once for the type and named after the declaring type of the running static
        /// initializer, which is MainWindow.
        /// </summary>
        private static readonly log4net.ILog Logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        #region enums

        private enum ProfileEnum
        {
            Normal,
            Compact,
            /// <summary>
            /// Each alias has the same underlying value as the member it is set to, so Standard
            /// equals Normal and Small equals Compact.
            /// </summary>
            Standard = Normal,   // spellings of other partial files, by meaning
            Small = Compact
        };
        #endregion

        #endregion

        #region ClassMembers
        #region DataGridTasks

        #endregion

        #endregion
    }
   
    #region Data type classes

    [Serializable()]
    public class QuickAccessToolbarButtonCollection : System.Collections.Generic.List<QuickAccessToolbarButton>  { }

    [Serializable()]
    public class QuickAccessToolbarButton
    {
        public System.Windows.Media.ImageSource LargeImageSource { get; set; }
        public System.Windows.Media.ImageSource SmallImageSource { get; set; }
        public string Label { get; set; }
        public Object QuickAccessToolBarId { get; set;}
        public Object ToolTip { get; set; }
        public string ToolTipDescription {get; set;}
        public string KeyTip { get; set; }
        /// <summary>
        /// Holds only the command's name as a string, not a command object.
        /// </summary>
        public string RoutedCommandName { get; set; }
    }
    #endregion
}
