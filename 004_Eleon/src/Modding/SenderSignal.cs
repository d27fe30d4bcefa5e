using Eleon;
using Eleon.Modding;
using System;
using UnityEngine;

namespace Eleon.Modding
{
    public struct SenderSignal
    {
        public string Name;
        public VectorInt3? BlockPos; // if this signal is a block signal
        public int Index; // if this signal is a control panel signal
    }
}
