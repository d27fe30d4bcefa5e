/*
 * Immutable integer 3D coordinate, built from ints or floored from a Unity Vector3. It supports
 * value equality, hashing and conversion to the center of its unit cell, and Undef marks an unset
 * position.
 */
using System;
using UnityEngine;

namespace Eleon.Modding
{
    public struct VectorInt3
    {
        /// <summary>
        /// All three components are int.MaxValue; it compares through == like any other value.
        /// </summary>
        public static readonly VectorInt3 Undef = new VectorInt3( int.MaxValue, int.MaxValue, int.MaxValue );

        #region Fields

        public readonly int x;
        public readonly int y;
        public readonly int z;

        #endregion

        #region C'Tors

        public VectorInt3( int nX, int nY, int nZ ) { x = nX; y = nY; z = nZ; }

        /// <summary>
        ///   Truncates the given vector into the coordinates, <i>floor</i> is used, similar to the client.
        /// </summary>
        public VectorInt3( Vector3 vector )
        {
            // Floor subtracts 0.999999 from negatives before truncating toward zero, so 2.7 gives
            // 2, -2.3 gives -3 and -2.0 gives -2.
            x = Floor( vector.x );
            y = Floor( vector.y );
            z = Floor( vector.z );
        }

        #endregion

        /// <summary>
        /// Adds half a unit per axis, so (1,2,3) becomes (1.5,2.5,3.5).
        /// </summary>
        public Vector3 CenterToVector3() { return new Vector3( x + 0.5f, y + 0.5f, z + 0.5f ); }

        public override string ToString() { return string.Format( "VectorInt3 {0}/{1}/{2}", x, y, z ); }

        #region equality

        public static bool operator ==( VectorInt3 lhs, VectorInt3 rhs ) { return lhs.x == rhs.x && lhs.y == rhs.y && lhs.z == rhs.z; }

        public static bool operator !=( VectorInt3 lhs, VectorInt3 rhs ) { return !( lhs == rhs ); }

        public bool Equals( VectorInt3 other ) { return this == other; }

        public override bool Equals( object other )
        {
            // An argument of any other type throws InvalidOperationException instead of returning
            // false.
            if( other.GetType() != typeof( VectorInt3 ) )
                throw new InvalidOperationException( string.Format("Must compare only 2 VectorInt3! other type: {0}", other.GetType() ) );

            return Equals( ( VectorInt3 )other );
        }

        /// <summary>
        /// For example, (1,0,0) hashes to 19961 and (0,0,1) to 1.
        /// </summary>
        public override int GetHashCode() { return x * 19961 + y * 53773 + z; }

        #endregion

        #region math helpers

        /// <summary>
        ///   Similar to <code>(int)Math.Floor(x)</code> without type conversions.
        /// </summary>
        private static int Floor( float x ) { return ( int )( x >= 0 ? x : ( x - 0.999999f ) ); }

        #endregion
    }
}
