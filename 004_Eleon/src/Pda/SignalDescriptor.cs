/*
 * Names a block signal together with its type. The name is written and read only when the type is
 * not Off, and Value is true only for On.
 */
using System;
using System.IO;

namespace Eleon.Pda
{
    public class SignalDescriptor
    {
        public BlockSignalType Type { get; set; } = BlockSignalType.Off;
        public string Name { get; set; }
        public bool Value => this.Type == BlockSignalType.On;

        public SignalDescriptor() { }

        public SignalDescriptor( BinaryReader br )
        {
            this.Type = ( BlockSignalType )br.ReadByte();
            if( this.Type != BlockSignalType.Off )
            {
                this.Name = br.ReadString();
            }
        }

        public void Write( BinaryWriter bw )
        {
            bw.Write( ( byte )this.Type );
            if( this.Type != BlockSignalType.Off )
            {
                // A null name is written as empty and comes back as an empty string.
                bw.Write( this.Name ?? "" );
            }
        }
    }
}
