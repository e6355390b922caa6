using System.Windows;



namespace braraVio.CRM.HtmlEditor

{
    /// <summary>

    /// Interaction logic for App.xaml

    /// </summary>

    public partial class App : Application

    {

    }

}
