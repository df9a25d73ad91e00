using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using BP2X.PluginInterfaces;
using RemotePlayer;

namespace BP2X.ServerPlugins.Example
{
    /// <summary>
    /// Does what the BP2X server does for the plug-in: loads it from its folder, starts it and
    /// starts a track on the first player (or, with --configure, shows its configuration dialog).
    /// </summary>
    class Program
    {
        [STAThread]
        static int Main(string[] args)
        {
            String folder = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);
            Directory.SetCurrentDirectory(folder);

            Assembly assembly = Assembly.LoadFrom(Path.Combine(folder, "BP2X.ServerPlugins.dll"));
            Type type = assembly.GetTypes().First(t => typeof(IServerPlugin).IsAssignableFrom(t));
            IServerPlugin plugin = (IServerPlugin)Activator.CreateInstance(type);
            Console.WriteLine("Loaded " + plugin.GetName());
            plugin.SetPluginDirectory(folder);

            if (args.Length > 0 && args[0] == "--configure")
            {
                plugin.ConfigurePlugin();
                return 0;
            }
            if (args.Length != 1)
            {
                Console.WriteLine("usage: BP2X.ServerPlugins.Example media-id | --configure");
                return 2;
            }

            plugin.Start();
            Console.WriteLine("Starting media " + args[0] + " on the first player");
            FirstPlayer.Player.Play(new Player.PlayerData { MediaId = int.Parse(args[0]) });
            // the plug-in publishes on a thread of its own
            Thread.Sleep(5000);
            plugin.Dispose();
            Console.WriteLine("Done: see NowPlayingWebExportPlugin.log in " + folder);
            return 0;
        }
    }
}
