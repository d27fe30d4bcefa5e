/*
 * Defines one PDA action: its title, the game event it checks, type and name filters, counters,
 * timer, guiding, completion signal, optional wave start and flags. It is filled either through
 * property setters or by Read from the versioned binary layout that Write produces. The binary
 * constructor first runs the parameterless one, so defaults exist before Read overwrites them.
 * Write always emits version 3; Read also handles older versions.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace Eleon.Pda
{
    public class ActionData : IParentLink
    {
        public string ActionTitle { get; set; }
        public string Description { get; set; }
        public bool DisplayTitle { get; set; }

        public GameEventType Check { get; set; }
        public List<string> Types { get; set; }
        /// <summary>
        /// These DefaultValue attributes take effect because the constructor calls
        /// SetPropertyDefaultValues.
        /// </summary>
        [DefaultValue( ListRequirement.NeedOne )] public ListRequirement Required { get; set; }
        public List<string> Names { get; set; }
        [DefaultValue( ListRequirement.NeedOne )] public ListRequirement NamesRequired { get; set; }
        public int Amount { get; set; }
        public int Value { get; set; }

        public bool IsOptional { get; set; }
        public bool IsInvisible { get; set; }
        public bool IsOrdered { get; set; }
        public bool Internal_AllowIncompleting { get; set; }

        public bool IncrementCounter { get; set; }

        public string CompletedMessage { get; set; }
        public bool AllowManualCompletion { get; set; }
        public int SetTimer { get; set; }
        public float TimerRate { get; set; }
        public WaveStartData WaveStart { get; set; }
        public List<string> RequiredInventory { get; set; }
        public GuidingType Guiding { get; set; }
        public int TriggerDistance { get; set; }
        [DefaultValue( -1 )] public int GuidingDistance { get; set; } = -1;
        public SignalDescriptor OnCompleteSignal { get; set; }

        public ulong LongId;
        public ulong ParentId;
        /// <summary>
        /// Parent returns ParentId; neither LongId nor ParentId is covered by Write or Read.
        /// </summary>
        public ulong Parent { get => ParentId; }

        public ActionData()
        {
            // Applies every DefaultValue attribute first; the assignments below then set defaults
            // that have no attribute.
            this.SetPropertyDefaultValues();
            this.OnCompleteSignal = new SignalDescriptor();
            this.DisplayTitle = true;
            this.IncrementCounter = true;
            this.TimerRate = 1f;
            this.TriggerDistance = 2;
        }

        /// <summary>
        /// Chains to the parameterless constructor, then Read overwrites every serialized property.
        /// </summary>
        public ActionData( BinaryReader br ) : this() { this.Read( br ); }

        public void Write( BinaryWriter bw )
        {
            // Raise this byte and add a branch in Read whenever the layout changes. Read uses it
            // to skip the legacy string and to default the three trailing flags.
            bw.Write( ( byte )3 ); // version

            // ActionTitle is written without a fallback, so it must be non-null. Description and
            // CompletedMessage fall back to empty strings, which Read returns as empty rather than
            // null.
            bw.Write( this.ActionTitle );
            bw.Write( this.DisplayTitle );
            bw.Write( this.Description ?? "" );
            bw.Write( ( ushort )this.Check );
            bw.Write( this.TimerRate );
            bw.Write( this.TriggerDistance );

            // Lists go through SharedUtils.Write, which writes a presence flag, so a null list
            // reads back as null, distinct from an empty one.
            bw.Write( this.Types, s => bw.Write( s ) );
            bw.Write( ( byte )this.Required );
            bw.Write( this.Names, s => bw.Write( s ) );
            bw.Write( ( byte )this.NamesRequired );
            bw.Write( this.Amount );
            bw.Write( this.IncrementCounter );

            bw.Write( this.Value );
            bw.Write( this.CompletedMessage ?? "" );
            bw.Write( this.AllowManualCompletion );
            bw.Write( ( byte )this.Guiding );
            bw.Write( ( ushort )this.GuidingDistance );
            this.OnCompleteSignal.Write( bw );

            // A presence flag precedes the optional wave data, so Read knows whether to construct
            // WaveStartData.
            var waveDataExists = this.WaveStart != null;
            bw.Write( waveDataExists );
            if( waveDataExists )
            {
                this.WaveStart.Write( bw );
            }

            bw.Write( this.SetTimer );
            bw.Write( this.RequiredInventory, s => bw.Write( s ) );

            bw.Write( this.IsOptional );
            bw.Write( this.IsOrdered );
            bw.Write( this.IsInvisible );
        }

        public void Read( BinaryReader br )
        {
            var version = br.ReadByte(); //! actual version must be increased if change read/write procedures, version 0 never used, special handling of version 1 below

            this.ActionTitle = br.ReadString();
            this.DisplayTitle = br.ReadBoolean();
            this.Description = br.ReadString();
            this.Check = ( GameEventType )br.ReadUInt16();
            this.TimerRate = br.ReadSingle();
            this.TriggerDistance = br.ReadInt32();

            this.Types = br.ReadList( () => br.ReadString() );
            this.Required = ( ListRequirement )br.ReadByte();
            this.Names = br.ReadList( () => br.ReadString() );
            this.NamesRequired = ( ListRequirement )br.ReadByte();
            this.Amount = br.ReadInt32();
            this.IncrementCounter = br.ReadBoolean();

            this.Value = br.ReadInt32();
            this.CompletedMessage = br.ReadString();
            this.AllowManualCompletion = br.ReadBoolean();
            this.Guiding = ( GuidingType )br.ReadByte();
            this.GuidingDistance = br.ReadUInt16();
            this.OnCompleteSignal = new SignalDescriptor( br );

            // Reset first, so a reused instance does not keep an old wave when the flag is false.
            this.WaveStart = null;
            if( br.ReadBoolean() )
            {
                this.WaveStart = new WaveStartData( br );
            }

            // Versions below 2 carried an extra string here; reading and discarding it keeps the
            // stream aligned for SetTimer.
            if( version < 2 )
            {
                br.ReadString(); //! legacy, no longer in use
            }

            this.SetTimer = br.ReadInt32();
            this.RequiredInventory = br.ReadList( () => br.ReadString() );

            if( version >= 3 )
            {
                this.IsOptional = br.ReadBoolean();
                this.IsOrdered = br.ReadBoolean();
                this.IsInvisible = br.ReadBoolean();
            }
            else
            {
                // Versions 1 and 2 store none of these flags, so all three become false.
                this.IsOrdered = this.IsInvisible = this.IsOptional = false;
            }
        }
    }
}
