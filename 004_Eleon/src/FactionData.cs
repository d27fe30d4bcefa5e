/*
 * Pairs a FactionGroup with an int Id. It serializes through protobuf-net or through a fixed
 * binary layout: one byte for Group, then the four-byte Id. Read must consume fields in the same
 * order Write emits them.
 */
using System.Reflection;
using System.IO;
using ProtoBuf;

[ProtoContract]
[Obfuscation( Exclude = true )] // see https://docs.microsoft.com/en-us/dotnet/api/system.reflection.obfuscationattribute?view=netframework-4.7.2
public struct FactionData
{
    [ProtoMember(1)] public FactionGroup Group;
    [ProtoMember(2)] public int Id;

    public void Read( BinaryReader br )
    {
        Group = ( FactionGroup )( br.ReadByte() );
        Id = br.ReadInt32();
    }

    public void Write( BinaryWriter bw )
    {
        bw.Write( ( byte )Group );
        bw.Write( Id );
    }

    /// <summary>
    /// Formats as Group, a dot, then Id.
    /// </summary>
    public override string ToString() { return string.Format( "{0}.{1}", Group, Id ); }
}
