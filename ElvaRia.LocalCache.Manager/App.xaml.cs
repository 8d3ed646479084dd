using System.Windows;
using MahApps.Metro.Controls;
using ElvaRia.LocalCache.Manager.Controllers;
using ElvaRia.LocalCache.Manager.Views;

namespace ElvaRia.LocalCache.Manager
{
    /// <summary>
    /// Starts the services, then shows the main view in the root window; stops them on exit.
    /// </summary>
    public partial class App : Application
    {
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            BasicServiceProvider.InitializeServices(null);
            BasicServiceProvider.RootWindow = new MetroWindow
            {
                Title = "ElvaRia Local Cache Manager",
                Width = 800,
                Height = 600,
                Content = new MainView()
            };
            MainWindow = BasicServiceProvider.RootWindow;
            MainWindow.Show();
        }

        private void Application_Exit(object sender, ExitEventArgs e)
        {
            BasicServiceProvider.StopAllServices();
            Logger.CloseLoggers();
        }
    }
}
