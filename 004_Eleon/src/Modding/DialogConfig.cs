/*
 * Describes a dialog as a protobuf-net contract: title, body, buttons, Esc and Enter button
 * indices, and text input limits.
 */
using System.ComponentModel;

namespace Eleon.Modding
{
    [ProtoBuf.ProtoContract]
    public class DialogConfig
    {
        [ProtoBuf.ProtoMember( 1 )] public string TitleText;
        [ProtoBuf.ProtoMember( 2 )] public string BodyText;
        /// <summary>
        /// protobuf-net skips a member equal to its DefaultValue and assumes that value when the
        /// member is absent. Each attribute must therefore match its initializer, or values would
        /// shift on a round trip.
        /// </summary>
        [ProtoBuf.ProtoMember( 3 ), DefaultValue( true )] public bool CloseOnLinkClick = true;

        [ProtoBuf.ProtoMember( 4 )] public string[] ButtonTexts;
        [ProtoBuf.ProtoMember( 5 ), DefaultValue( -1 )] public int ButtonIdxForEsc = -1;
        [ProtoBuf.ProtoMember( 6 ), DefaultValue( -1 )] public int ButtonIdxForEnter = -1;
        [ProtoBuf.ProtoMember( 7 )] public int MaxChars;
        [ProtoBuf.ProtoMember( 8 )] public string Placeholder;
        [ProtoBuf.ProtoMember( 9 )] public string InitialContent;
    }
}
