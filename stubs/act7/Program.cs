// Stand-in for the host program, act7.exe, not the program itself: creates the application,
// loads the plug-ins named by ACT_PLUGINS, logs on as ACT_USER to the database named by
// ACT_DATABASE and shows its window; on close it logs off and unloads the plug-ins.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Act.UI;

namespace act7
{
    public static class Program
    {
        [STAThread]
        private static void Main()
        {
            var app = new ActApplication();
            List<IPlugin> plugins = LoadPlugins(app, Environment.GetEnvironmentVariable("ACT_PLUGINS"));
            app.LogOn(Environment.GetEnvironmentVariable("ACT_USER"));
            Application.Run(app.Window);
            app.LogOff();
            plugins.ForEach(plugin => plugin.OnUnLoad());
        }

        /// <summary>Creates each public IPlugin class of the assemblies named (separated by ';') and calls its OnLoad.</summary>
        public static List<IPlugin> LoadPlugins(ActApplication app, string assemblyPaths)
        {
            List<IPlugin> plugins = (assemblyPaths ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                .SelectMany(path => Assembly.LoadFrom(path).GetExportedTypes())
                .Where(type => typeof(IPlugin).IsAssignableFrom(type) && type.IsClass && !type.IsAbstract)
                .Select(type => (IPlugin)Activator.CreateInstance(type)).ToList();
            plugins.ForEach(plugin => plugin.OnLoad(app));
            return plugins;
        }
    }
}
