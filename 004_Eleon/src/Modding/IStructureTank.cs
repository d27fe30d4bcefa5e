/*
 * Exposes a structure tank's capacity and content, and a call that adds content.
 */
using Eleon;
using Eleon.Modding;
using UnityEngine;

namespace Eleon.Modding
{
    public interface IStructureTank
    {
        float Capacity { get; }
        float Content { get; }
        bool UsesIntegerAmounts { get; }

        void AddContent(float amount);

    }


}
