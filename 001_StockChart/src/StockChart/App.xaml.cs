using System.Windows;

namespace StockChart
{
    /// <summary>
    /// The program's start: opens the main window, which becomes Application.Current.MainWindow.
    /// </summary>
    public partial class App : Application
    {
        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);
            new MainWindow().Show();
        }
    }
}
