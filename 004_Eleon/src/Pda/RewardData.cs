/*
 * Describes one chapter reward: type, item, count, meta value, optional faction list, and optional
 * drop boxes with range and air-drop flag. Write emits version 2. The binary constructor also
 * reads version 1, where Meta is absent and becomes 0.
 */
using System.IO;

namespace Eleon.Pda
{
    public class RewardData
    {
        public RewardType Type { get; set; }
        public string Item { get; set; }
        public int Count { get; set; }
        public int Meta { get; set; }
        public string[] Faction { get; set; }
        public string[] DropBox { get; set; }
        public int DropRange { get; set; }
        public bool AirDrop { get; set; }

        public RewardData() { }

        public void Write( BinaryWriter bw )
        {
            bw.Write( ( byte )2 ); //! version

            bw.Write( ( byte )Type );
            bw.Write( Item ?? "" );
            bw.Write( Count );
            bw.Write( Meta );

            // Null and empty arrays are both written as absent, so an empty array reads back as
            // null.
            var hasFactionList = Faction != null && Faction.Length > 0;
            bw.Write( hasFactionList );
            if( hasFactionList )
            {
                // The element count is stored in one byte, matching the single ReadByte in the
                // constructor.
                bw.Write( ( byte )Faction.Length );
                for( int _ = 0; _ < Faction.Length; _++ )
                {
                    bw.Write( Faction[_] );
                }
            }

            var hasDropBoxes = DropBox != null && DropBox.Length > 0;
            bw.Write( hasDropBoxes );
            if( hasDropBoxes )
            {
                bw.Write( ( byte )DropBox.Length );
                for( int _ = 0; _ < DropBox.Length; _++ )
                {
                    bw.Write( DropBox[_] );
                }
                // DropRange and AirDrop are stored only when drop boxes exist; otherwise they read
                // back as 0 and false. DropRange is narrowed to 16 bits.
                bw.Write( ( short )DropRange );
                bw.Write( AirDrop );
            }
        }

        public RewardData( BinaryReader br )
        {
            var version = br.ReadByte(); //! actual version must be increased if change read/write procedures, version 0 never used

            Type = ( RewardType )br.ReadByte();
            Item = br.ReadString();
            Count = br.ReadInt32();
            // Version 1 streams have no Meta, so it defaults to 0.
            Meta = version >= 2 ? br.ReadInt32() : 0;
            if( br.ReadBoolean() )
            {
                var num = br.ReadByte();
                Faction = new string[num];
                for( int _ = 0; _ < num; _++ )
                {
                    Faction[_] = br.ReadString();
                }
            }

            if( br.ReadBoolean() )
            {
                var num = br.ReadByte();
                DropBox = new string[num];
                for( int _ = 0; _ < num; _++ )
                {
                    DropBox[_] = br.ReadString();
                }
                // Read as a signed 16-bit value and widened back to int.
                DropRange = br.ReadInt16();
                AirDrop = br.ReadBoolean();
            }
        }
    }
}
