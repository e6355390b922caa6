/*
 * Text prompt whose result is stored only when Done is pressed. Abort or closing the window leaves
 * it unset.
 */
using System.Windows;

namespace braraVio.Search.Application
{
    /// <summary>
    /// Interaction logic for InputWindow.xaml
    /// </summary>
    public partial class InputWindow : Window
    {
        private string _input;
        public InputWindow()
        {
            InitializeComponent();
        }

        public InputWindow(string defaultText) : this()
        {
            InputBox.Text = defaultText;
        }

        /// <summary>
        /// Returns null unless Done was pressed, so null means the prompt was cancelled.
        /// </summary>
        public string GetInput()
        {
            return _input;
        }

        private void OnDoneButtonClicked(object sender, RoutedEventArgs e)
        {
            _input = InputBox.Text;
            Close();
        }

        private void OnAbortButtonClicked(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
