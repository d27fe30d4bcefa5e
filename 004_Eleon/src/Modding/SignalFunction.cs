/*
 * Describes one signal receiver: block function, behaviour, block position and inversion flag.
 */
using Eleon;

namespace Eleon.Modding
{

    public struct SignalFunction
    {
        public BlockFunction Func;
        public SignalBehaviour Behavior;
        public VectorInt3 BlockPos;
        public bool IsInverting;
    }
}
