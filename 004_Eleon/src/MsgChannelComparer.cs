/*
 * Compares MsgChannel values directly and hashes each by its value cast to byte. Instance is one
 * shared comparer with no state.
 */
using System.Collections.Generic;

namespace Eleon
{
    public class MsgChannelComparer : IEqualityComparer<MsgChannel>
    {
        public static readonly MsgChannelComparer Instance = new MsgChannelComparer();

        public bool Equals( MsgChannel a, MsgChannel b ) { return a == b; }

        public int GetHashCode( MsgChannel a ) { return ( byte )a; }
    }
}
