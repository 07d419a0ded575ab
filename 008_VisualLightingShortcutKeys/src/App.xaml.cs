using System;
using System.IO;
using System.Windows;

namespace VisualLightingShortcutKeys
{
    /// <summary>
    /// Start: sets up the container (Core.Startup) and shows the main window; the two XML files lie beside the program.
    /// </summary>
    public partial class App : Application
    {
        public static string CommandsXmlFilePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Commands.xml");
        public static string KeyBindingsXmlFilePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KeyBindings.xml");

        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);
            Core.Startup.Configure();
            new MainWindow().Show();
        }
    }
}
