// Stands in for the BP2X server's assembly: the plug-in interface the server calls.
using System;

namespace BP2X.PluginInterfaces
{
    /// <summary>
    /// What the server calls on a plug-in
    /// </summary>
    public interface IServerPlugin : IDisposable
    {
        String GetName();
        String GetDescription();
        void SetPluginDirectory(String dir);
        void Start();
        void ConfigurePlugin();
        Boolean IsConfigurable();
    }
}
