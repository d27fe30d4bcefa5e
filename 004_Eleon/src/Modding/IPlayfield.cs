/*
 * Declares a mod's view of one playfield: its names and solar-system coordinates, int-keyed player
 * and entity maps, and calls that spawn and remove entities, prefabs, voxel areas and test
 * players. The Spawn and Add calls return an int, and the Move and Remove calls take an int id.
 */
using Eleon;
using Eleon.Modding;
using System.Collections.Generic;
using UnityEngine;

namespace Eleon.Modding
{
    public interface IPlayfield
    {
        string Name { get; }
        string PlayfieldType { get; }
        string PlanetType { get; }
        string PlanetClass { get; }
        string SolarSystemName { get; }
        VectorInt3 SolarSystemCoordinates { get; }

        bool IsPvP { get; }

        Dictionary<int, IPlayer> Players { get; }
        Dictionary<int, IEntity> Entities { get; }

        int SpawnEntity(string entityType, Vector3 pos, Quaternion rot);
        int SpawnPrefab(string prefabName, Vector3 pos);
        void RemoveEntity(int entityId);

        /// <summary>
        /// Returns a bool and also takes a LockResultCallback, which receives the structure id, the
        /// block position and a success flag.
        /// </summary>
        bool LockStructureDevice(int structureId, VectorInt3 posInStruct, bool doLock, LockResultCallback resultHandler);
        bool IsStructureDeviceLocked(int structureId, VectorInt3 posInStruct);

        int AddVoxelArea(Vector3 pos, int sizeInMeter);
        bool MoveVoxelArea(int id, Vector3 pos);
        bool RemoveVoxelArea(int id);

        int SpawnTestPlayer(Vector3 pos);
        bool RemoveTestPlayer(int entityId);

        float GetTerrainHeightAt(float x, float z);

        // Events
        event EntityDelegate OnEntityLoaded;
        event EntityDelegate OnEntityUnloaded;
    }
}
