/*
 * Holds a wave's name, cost, target and faction, written as a version byte followed by the four
 * values. Read skips the version, and the binary constructor is its only caller.
 */
using System.IO;

namespace Eleon.Pda
{
    public class WaveStartData
    {
        public string Name { get; set; }
        public int Cost { get; set; }
        public string Target { get; set; }
        public string Faction { get; set; }

        public WaveStartData() { }

        public WaveStartData( BinaryReader br ) { this.Read( br ); }

        private void Read( BinaryReader _br )
        {
            var version = _br.ReadByte(); //! actual version must be increased if change read/write procedures, version 0 never used
            Name = _br.ReadString();
            Cost = _br.ReadInt32();
            Target = _br.ReadString();
            Faction = _br.ReadString();
        }

        public void Write( BinaryWriter bw )
        {
            bw.Write( ( byte )1 ); //! version
            // Null strings are stored as empty and read back as empty, not null.
            bw.Write( Name ?? "" );
            bw.Write( Cost );
            bw.Write( Target ?? "" );
            bw.Write( Faction ?? "" );
        }
    }
}
