// Stands in for the BP2X server's assembly: the two players and their event clients, in this process.
using System;
using System.Collections.Generic;

namespace RemotePlayer
{
    /// <summary>
    /// A client that a player tells of its events
    /// </summary>
    public interface IPlayerEventClient
    {
        object ReceivePlayerMessage(Player.PlayerEventType EventType, Player.PlayerData Data);
    }

    /// <summary>
    /// A play-out player
    /// </summary>
    public class Player : MarshalByRefObject
    {
        public enum PlayerEventType
        {
            OnStart
        }

        [Serializable]
        public class PlayerData
        {
            public int MediaId { get; set; }
            public String Filename { get; set; }
        }

        private readonly List<IPlayerEventClient> _clients = new List<IPlayerEventClient>();

        public bool IsClientAttached(IPlayerEventClient client)
        {
            lock (_clients) return _clients.Contains(client);
        }

        public void AttachClient(IPlayerEventClient client)
        {
            lock (_clients) _clients.Add(client);
        }

        public void DetachClient(IPlayerEventClient client)
        {
            lock (_clients) _clients.Remove(client);
        }

        /// <summary>
        /// Starts a track: every attached client is sent OnStart with its data
        /// </summary>
        public void Play(PlayerData data)
        {
            IPlayerEventClient[] clients;
            lock (_clients) clients = _clients.ToArray();
            foreach (IPlayerEventClient client in clients)
                client.ReceivePlayerMessage(PlayerEventType.OnStart, data);
        }
    }

    public class FirstPlayer : Player
    {
        private static readonly FirstPlayer _player = new FirstPlayer();
        public static FirstPlayer Player { get { return _player; } }
    }

    public class SecondPlayer : Player
    {
        private static readonly SecondPlayer _player = new SecondPlayer();
        public static SecondPlayer Player { get { return _player; } }
    }
}
