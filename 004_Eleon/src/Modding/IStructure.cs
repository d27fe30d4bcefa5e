/*
 * Declares a mod's view of one built structure: bounds in integer block coordinates, status flags
 * and counts, its fuel, oxygen and pentaxid tanks, docked vessels, pilot and passengers, and
 * signals. Devices and blocks are looked up by custom name, device type or position.
 * StructToGlobalPos and GlobalToStructPos convert between the integer block grid and world Vector3
 * positions.
 */
using Eleon.Modding;
using System.Collections.Generic;
using UnityEngine;

namespace Eleon.Modding
{
    public interface IStructure
    {
        VectorInt3 MinPos { get; }
        VectorInt3 MaxPos { get; }
        int Id { get; }

        bool IsReady { get; }
        bool IsPowered { get; }
        bool IsOfflineProtectable { get; }

        float DamageLevel { get; }

        int BlockCount { get; }
        int DeviceCount { get; }
        int LightCount { get; }
        int TriangleCount { get; }

        float Fuel { get; }

        int PowerOutCapacity { get; }
        int PowerConsumption { get; }

        string PlayerCreatedSteamId { get; }

        CoreType CoreType { get; }
        int SizeClass { get; }

        bool IsShieldActive { get; }
        int ShieldLevel { get; }

        float TotalMass { get; }

        bool HasLandClaimDevice { get; }

        ulong LastVisitedTicks { get; }


        string[] GetAllCustomDeviceNames();
        List<VectorInt3> GetDevicePositions(string customDeviceName);
        IDevicePosList GetDevices(DeviceTypeName name);

        /// <summary>
        /// The generic overloads find a device by three ints, a block name, a VectorInt3 or a
        /// Vector3, and T must be a class that implements IDevice.
        /// </summary>
        T GetDevice<T>(int x, int y, int z) where T : class, IDevice;
        T GetDevice<T>(string blockName) where T : class, IDevice;
        T GetDevice<T>(VectorInt3 pos) where T : class, IDevice;
        T GetDevice<T>(Vector3 pos) where T : class, IDevice;

        IBlock GetBlock(VectorInt3 pos);
        IBlock GetBlock(int x, int y, int z);

        /// <summary>
        /// Takes a batch of positions and colours, and applies the one BlockSide argument to every
        /// entry.
        /// </summary>
        void SetColorOfBlocks(List<BlockPosColor> posAndColors, BlockSide side);

        void SetFaction(FactionGroup group, int entityId);

        IStructureTank FuelTank { get; }
        IStructureTank OxygenTank { get; }
        IStructureTank PentaxidTank { get; }

        IEntity Entity { get; }

        List<IStructure> GetDockedVessels();

        IPlayer Pilot { get; }
        List<IPlayer> GetPassengers();

        // Signals
        List<SenderSignal> GetBlockSignals(string filter = null);
        List<SenderSignal> GetControlPanelSignals();

        List<SignalFunction> GetSignalReceivers(string name);

        bool GetSignalState(string name);
        string GetSendSignalName(VectorInt3 pos);

        /// <summary>
        /// Handlers receive the signal name, its new state and the id of the entity that triggered
        /// the change.
        /// </summary>
        event SignalChangedEventHandler SignalChanged;

        Vector3 StructToGlobalPos(VectorInt3 structPos);
        VectorInt3 GlobalToStructPos(Vector3 globalPos);
    }
}
