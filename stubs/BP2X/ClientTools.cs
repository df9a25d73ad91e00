// Stands in for the BP2X server's assembly: the players live in this process, so there is nothing to register.
namespace RemotingLibrary
{
    public class ClientTools
    {
        public void RegisterRemotePlayers()
        {
        }

        public void RegisterBusinessObjects()
        {
        }
    }
}
