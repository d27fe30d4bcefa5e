/*
 * Declares what a mod can read from a player entity, on top of IEntity: identity and faction,
 * paired current and maximum vital stats, tallies such as kills and credits, what the player is in
 * or driving, and the toolbar and bag item lists. Only the Teleport calls act on the player, and
 * both return a bool.
 */
using Eleon;
using Eleon.Modding;
using System.Collections.Generic;
using UnityEngine;

namespace Eleon.Modding
{
    public interface IPlayer : IEntity
    {
        string SteamId { get; }
        string StartPlayfield { get; }
        byte Origin { get; }
        FactionData FactionData { get; }
        FactionRole FactionRole { get; }

        float Health { get; }
        float HealthMax { get; }
        float Oxygen { get; }
        float OxygenMax { get; }
        float Stamina { get; }
        float StaminaMax { get; }
        float Food { get; }
        float FoodMax { get; }
        float Radiation { get; }
        float RadiationMax { get; }
        float BodyTemp { get; }
        float BodyTempMax { get; }

        int Kills { get; }
        int Died { get; }
        double Credits { get; }
        int ExperiencePoints { get; }
        int UpgradePoints { get; }
        int Ping { get; }

        IStructure CurrentStructure { get; }
        IEntity DrivingEntity { get; }
        bool IsPilot { get; }
        int HomeBaseId { get; }
        string SteamOwnerId { get; }
        int Permission { get; }

        List<ItemStack> Toolbar { get; }
        List<ItemStack> Bag { get; }
        /// <summary>
        /// This overload also names a target playfield and a rotation, while the single-argument
        /// form takes only a position.
        /// </summary>
        bool Teleport(string playfield, Vector3 pos, Vector3 rot);
        bool Teleport(Vector3 pos);

    }


}
