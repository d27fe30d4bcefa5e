/*
 * Value record of a player's id, names, playfield and online state.
 */
using UnityEngine;

namespace Eleon.Modding
{
    public struct PlayerData
    {
        public int EntityId;
        public string PlayerName;
        public string SteamId;
        public string PlayfieldName;
        public bool IsOnline;
    }
}
