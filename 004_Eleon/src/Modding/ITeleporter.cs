/*
 * A device whose target TeleporterData can be read and replaced.
 */
using Eleon;
using Eleon.Modding;
using UnityEngine;

namespace Eleon.Modding
{
    public interface ITeleporter : IDevice
    {
        TeleporterData TargetData { get; set; }
    }
}
