// Stand-in for the Discord library that the chat bridge imports (not served by the package registry): only what
// clsDiscord calls (a client made from the bot token, connect, disconnect, send a text to a channel id). It never
// touches the network; what would be posted is kept per channel, so a test can read it.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace DSharpPlus
{
    /// <summary>The settings a client is made from.</summary>
    public sealed class DiscordConfiguration
    {
        public string Token { get; set; } = "";
    }

    /// <summary>A bot's connection. Every call finishes before its task is returned.</summary>
    public sealed class DiscordClient : IDisposable
    {
        private static readonly Dictionary<ulong, List<string>> s_Posted = new Dictionary<ulong, List<string>>();

        public DiscordClient(DiscordConfiguration config)
        {
            if (config == null || string.IsNullOrEmpty(config.Token)) throw new ArgumentException("A token is needed.", nameof(config));
        }

        public bool IsConnected { get; private set; }

        public Task ConnectAsync()
        {
            IsConnected = true;
            return Task.FromResult(0);
        }

        public Task DisconnectAsync()
        {
            IsConnected = false;
            return Task.FromResult(0);
        }

        /// <summary>Posts a text to a channel; a client that is not connected fails.</summary>
        public Task SendMessageAsync(ulong channelId, string content)
        {
            if (!IsConnected) throw new InvalidOperationException("Not connected.");
            lock (s_Posted)
            {
                if (!s_Posted.TryGetValue(channelId, out var lines)) s_Posted[channelId] = lines = new List<string>();
                lines.Add(content);
            }
            return Task.FromResult(0);
        }

        public void Dispose() => IsConnected = false;

        /// <summary>What the clients have posted to a channel so far (for tests).</summary>
        public static IReadOnlyList<string> Posted(ulong channelId)
        {
            lock (s_Posted) return s_Posted.TryGetValue(channelId, out var lines) ? lines.ToList() : new List<string>();
        }

        /// <summary>Forgets what was posted (for tests).</summary>
        public static void ClearPosted()
        {
            lock (s_Posted) s_Posted.Clear();
        }
    }
}
