/*
 * Holds a PDA's creator name and its chapters. They are written or read as a version byte, the
 * creator string, a chapter count and each chapter in turn; Read ignores the version byte.
 */
using System.Collections.Generic;
using System.IO;

namespace Eleon.Pda
{
    public class PdaData
    {
        public string Creator { get; set; }

        public List<ChapterData> Chapters { get; set; }

        public PdaData() { }

        public PdaData( BinaryReader br ) { Read( br ); }

        public void Write( BinaryWriter bw )
        {
            bw.Write( ( byte )1 );
            // Creator has no null fallback and must be set before Write.
            bw.Write( Creator );
            bw.Write( Chapters?.Count ?? 0 );
            if( Chapters != null )
            {
                foreach( var cd in Chapters )
                {
                    cd.Write( bw );
                }
            }
        }

        public void Read( BinaryReader br )
        {
            var _ = br.ReadByte();
            Creator = br.ReadString();
            var count = br.ReadInt32();
            // A count of zero reads back as a null Chapters list, not an empty one.
            Chapters = count > 0 ? new List<ChapterData>() : null;
            for( int i = 0; i < count; i++ )
            {
                Chapters.Add( new ChapterData( br ) );
            }
        }
    }
}
