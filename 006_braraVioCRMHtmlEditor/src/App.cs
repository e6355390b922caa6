namespace braraVio.CRM.HtmlEditor

{

    /// <summary>

    /// Interaktionslogik für "App.xaml"

    /// </summary>

    public partial class App 

    {

        /// <summary>

        /// Initializes a new instance of the <see cref="App"/> class.

        /// </summary>

        public App()

        {

        }

    }

}
