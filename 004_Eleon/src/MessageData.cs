/*
 * Holds one message as a protobuf-net contract: its sender, channel, recipient, text, a loca-key
 * flag, two optional arguments and the game time. The copy constructor duplicates every field into
 * a new instance.
 */
using ProtoBuf;
using Eleon.Modding;

namespace Eleon
{
    [ProtoContract]
    public class MessageData
    {
        [ProtoMember(12)] public ulong GameTime;

        [ProtoMember(1)] public SenderType SenderType;
        [ProtoMember(2)] public MsgChannel Channel;

        /// <summary>
        /// Both entity ids start as ModConsts.InvalidEntityId, so a message built without setting
        /// them carries that value rather than zero.
        /// </summary>
        [ProtoMember(3)] public int SenderEntityId = ModConsts.InvalidEntityId;
        [ProtoMember(4)] public FactionData SenderFaction;
        [ProtoMember(5)] public string SenderNameOverride;

        [ProtoMember(6)] public int RecipientEntityId = ModConsts.InvalidEntityId;
        [ProtoMember(7)] public FactionData RecipientFaction;

        [ProtoMember(8)] public string Text;
        [ProtoMember(9)] public bool IsTextLocaKey;
        [ProtoMember(10)] public string Arg1;
        [ProtoMember(11)] public string Arg2;

        public MessageData() { }

        /// <summary>
        /// Copies all twelve serialized fields; FactionData is a struct, so sender and recipient
        /// factions are copied by value.
        /// </summary>
        public MessageData(MessageData other)
        {
            SenderType = other.SenderType;
            Channel = other.Channel;

            SenderEntityId = other.SenderEntityId;
            SenderFaction = other.SenderFaction;
            SenderNameOverride = other.SenderNameOverride;

            RecipientEntityId = other.RecipientEntityId;
            RecipientFaction = other.RecipientFaction;

            Text = other.Text;
            IsTextLocaKey = other.IsTextLocaKey;
            Arg1 = other.Arg1;
            Arg2 = other.Arg2;

            GameTime = other.GameTime;
        }
    }
}
