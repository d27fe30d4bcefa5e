/*
 * Defines one PDA chapter: texts, picture, category, visibility and activation restrictions,
 * playfield lists, rewards, chapter links, timers, repeat conditions and its tasks. Instances are
 * built through property setters or from a versioned binary stream. Write always emits version 6,
 * and Read reads version-gated fields only when the stored version has them.
 * GetChapterStartMessage normalizes the start message text, and ApplyOverrides replaces
 * Activatable or Visibility from strings. Nested rewards, activations, repeat data and tasks are
 * serialized inline in the same stream.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace Eleon.Pda
{
    public class ChapterData : IParentLink
    {
        public string ChapterTitle { get; set; }
        public string StartMessage { get; set; }
        public string Preamble { get; set; }
        public string Description { get; set; }
        public string SkipMessage { get; set; }
        public bool HideTasks { get; set; }
        public string PictureFile { get; set; }
        public bool NoSkip { get; set; }
        public float StartDelay { get; set; }
        public ChapterCategory Category { get; set; }
        public string Faction { get; set; }
        public string Group { get; set; }

        public ChapterRestriction Visibility { get; set; }
        public int ReputationLevel { get; set; }

        public ChapterRestriction Activatable { get; set; }
        public int PlayerLevel { get; set; }
        /// <summary>
        /// The five playfield-related lists start empty so HasPlayfieldRestriction can read Count.
        /// Read replaces them with whatever ReadList returns, which is null when the stream marked
        /// the list absent.
        /// </summary>
        public List<string> PlayfieldTypes { get; set; } = new List<string>();
        public List<string> Playfields { get; set; } = new List<string>();
        public List<string> PdaReferral { get; set; } = new List<string>();
        public List<string> VisibleOnStartPlayfields { get; set; } = new List<string>();
        public List<string> VisibleOnStartPlayfieldTypes { get; set; } = new List<string>();
        public bool HasPlayfieldRestriction
        {
            // True when any of the five lists is non-empty; for example, a single entry in
            // PdaReferral alone makes it true.
            get => this.VisibleOnStartPlayfields.Count > 0 || this.VisibleOnStartPlayfieldTypes.Count > 0 || this.PlayfieldTypes.Count > 0 || this.Playfields.Count > 0 || this.PdaReferral.Count > 0;
        }

        public string CompletedMessage { get; set; }
        public string CompletedSound { get; set; }

        public bool NotParallel { get; set; }
        public bool AutoActivateOnGameStart { get; set; }

        public List<ChapterActivationData> ChapterActivation { get; set; }
        /// <summary>
        /// A null list gives a lifted null comparison, which evaluates to false.
        /// </summary>
        public bool IsUsingChapterActivation { get => this.ChapterActivation?.Count > 0; }

        public List<RewardData> Rewards { get; set; }
        public List<RewardData> RewardsOnSkip { get; set; }
        /// <summary>
        /// Code referencing this property does not compile. If the setter is invoked anyway, for
        /// example through reflection, it stores into RewardedChapters and logs an error-level
        /// obsolete notice.
        /// </summary>
        [Obsolete( "Use 'RewardedChapters'", error: true )] public List<string> EnableChapters { get => this.RewardedChapters; set { this.RewardedChapters = value; SharedUtils.LogObsolete( "PDA", "Chapter", "EnableChapters", "Misleading name, use 'RewardedChapters' instead", isError: true ); } }
        public List<string> RewardedChapters { get; set; }
        public List<string> RewardedChaptersOnSkip { get; set; }
        public string ActivateChapterOnCompletion { get; set; }
        public string ActivateChapterOnSkip { get; set; }

        public int ActionTimeoutHours { get; set; }
        public int PlayerCredits { get; set; }
        public int CoreTimer { get; set; }
        public int WaitForPlayers { get; set; }

        public string TaskUINotation { get; set; }

        public List<TaskData> Tasks { get; set; }
        public RepeatData RepeatConditions { get; set; }

        public ulong LongId;
        /// <summary>
        /// Always 0 for a chapter, unlike ActionData, which returns its ParentId.
        /// </summary>
        public ulong Parent { get => 0; }

        /// <summary>
        /// Sets both restrictions to Always and PlayerLevel to 1; the binary constructor does not
        /// run this, so those values come only from the stream.
        /// </summary>
        public ChapterData()
        {
            this.Visibility = ChapterRestriction.Always;
            this.Activatable = ChapterRestriction.Always;
            this.PlayerLevel = 1;
            this.ChapterActivation = new List<ChapterActivationData>();
        }

        /// <summary>
        /// Does not chain to the parameterless constructor; only property initializers run, so
        /// Group and Faction stay null for streams older than version 4.
        /// </summary>
        public ChapterData( BinaryReader br ) { this.Read( br ); }

        /// <summary>
        /// Returns the text used at chapter start. A null StartMessage with Description "X" gives
        /// "mbox|X". "chat|" gives "chat|" plus Description. "hello" has no separator, logs a
        /// warning and gives the malformed placeholder. Empty text and text such as "mbox|key" come
        /// back unchanged.
        /// </summary>
        public string GetChapterStartMessage()
        {
            // Null arises for streams before version 3, which lack StartMessage. Write stores null
            // as empty, so after a round trip this branch no longer applies.
            if( this.StartMessage == null )
            {
                if( this.Description != null )
                {
                    // Loading an old PDA download, the Description was used as the mbox text.
                    return "mbox|" + this.Description;
                }
                else
                {
                    return null;
                }
            }
            else if( this.StartMessage.Length > 0 )
            {
                // StartMessage must begin with 'mbox|' or 'chat|'.
                int index = this.StartMessage.IndexOf( '|' );
                if( index < 0 )
                {
                    EleonUtils.LogWarning( "Chapter '" + this.ChapterTitle + "' has malformed StartMessage" );
                    return "mbox|MALFORMED_START_MESSAGE";
                }
                else if( index == this.StartMessage.Length - 1 )
                {
                    // Missing the loca key at the end, append the Description as loca key.
                    return this.StartMessage + this.Description;
                }
            }

            return this.StartMessage;
        }

        public void Write( BinaryWriter bw )
        {
            // Raise this and gate new fields in Read by version. Read currently gates StartMessage
            // (3), Group and Faction (4), TaskUINotation (5) and RewardedChaptersOnSkip (6).
            bw.Write( ( byte )6 ); // version

            // ChapterTitle has no null fallback and must be set; the other strings are stored as
            // empty when null.
            bw.Write( this.ChapterTitle );
            bw.Write( this.Preamble ?? "" );
            bw.Write( this.Description ?? "" );
            bw.Write( this.StartMessage ?? "" );
            bw.Write( this.PictureFile ?? "" );
            bw.Write( this.SkipMessage ?? "" );
            bw.Write( this.HideTasks );
            bw.Write( this.StartDelay );
            bw.Write( ( byte )this.Category );
            bw.Write( this.Group ?? "" );
            bw.Write( this.Faction ?? "" );
            bw.Write( ( byte )this.Visibility );
            bw.Write( this.ReputationLevel );
            bw.Write( ( byte )this.Activatable );
            bw.Write( this.PlayerLevel );
            bw.Write( this.NotParallel );
            bw.Write( this.CoreTimer );
            bw.Write( this.WaitForPlayers );
            // Each list uses SharedUtils.Write with a presence flag; element writers for rewards
            // and activations call the nested type's own Write.
            bw.Write( this.VisibleOnStartPlayfields, s => bw.Write( s ) );
            bw.Write( this.VisibleOnStartPlayfieldTypes, s => bw.Write( s ) );
            bw.Write( this.CompletedMessage ?? "" );
            bw.Write( this.CompletedSound ?? "" );
            bw.Write( this.AutoActivateOnGameStart );
            bw.Write( this.NoSkip );
            bw.Write( this.Rewards, ( reward ) => reward.Write( bw ) );
            bw.Write( this.RewardsOnSkip, ( reward ) => reward.Write( bw ) );
            bw.Write( this.RewardedChapters, s => bw.Write( s ) );
            bw.Write( this.RewardedChaptersOnSkip, s => bw.Write( s ) );
            bw.Write( this.ChapterActivation, ( cad ) => cad.Write( bw ) );
            bw.Write( this.PlayfieldTypes, s => bw.Write( s ) );
            bw.Write( this.Playfields, s => bw.Write( s ) );
            bw.Write( this.PdaReferral, s => bw.Write( s ) );
            bw.Write( this.ActivateChapterOnCompletion ?? "" );
            bw.Write( this.ActivateChapterOnSkip ?? "" );
            bw.Write( this.ActionTimeoutHours );
            bw.Write( this.PlayerCredits );
            bw.Write( this.TaskUINotation ?? "" );

            var repeatConditionsExist = this.RepeatConditions != null;
            bw.Write( repeatConditionsExist );
            if( repeatConditionsExist )
            {
                this.RepeatConditions.Write( bw );
            }

            // Tasks carry a plain count without a presence flag, so null and empty both write 0,
            // and Read turns 0 into a null list.
            int numTasks = this.Tasks == null ? 0 : this.Tasks.Count;
            bw.Write( numTasks );
            if( numTasks > 0 )
            {
                foreach( var task in this.Tasks )
                {
                    task.Write( bw );
                }
            }
        }

        public void Read( BinaryReader br )
        {
            var version = br.ReadByte(); //! actual version must be increased if change read/write procedures, version 0 never used

            this.ChapterTitle = br.ReadString();
            this.Preamble = br.ReadString();
            this.Description = br.ReadString();
            // Version-gated fields are read only when the stored version includes them. Otherwise
            // they become null, except Group and Faction, which are left untouched.
            this.StartMessage = version >= 3 ? br.ReadString() : null;
            this.PictureFile = br.ReadString();
            this.SkipMessage = br.ReadString();
            this.HideTasks = br.ReadBoolean();
            this.StartDelay = br.ReadSingle();
            this.Category = ( ChapterCategory )br.ReadByte();
            if( version >= 4 )
            {
                this.Group = br.ReadString();
                this.Faction = br.ReadString();
            }
            this.Visibility = ( ChapterRestriction )br.ReadByte();
            this.ReputationLevel = br.ReadInt32();
            this.Activatable = ( ChapterRestriction )br.ReadByte();
            this.PlayerLevel = br.ReadInt32();
            this.NotParallel = br.ReadBoolean();
            this.CoreTimer = br.ReadInt32();
            this.WaitForPlayers = br.ReadInt32();
            this.VisibleOnStartPlayfields = br.ReadList( () => br.ReadString() );
            this.VisibleOnStartPlayfieldTypes = br.ReadList( () => br.ReadString() );
            this.CompletedMessage = br.ReadString();
            this.CompletedSound = br.ReadString();
            this.AutoActivateOnGameStart = br.ReadBoolean();
            this.NoSkip = br.ReadBoolean();
            this.Rewards = br.ReadList( () => new RewardData( br ) );
            this.RewardsOnSkip = br.ReadList( () => new RewardData( br ) );
            this.RewardedChapters = br.ReadList( () => br.ReadString() );
            this.RewardedChaptersOnSkip = version >= 6 ? br.ReadList( () => br.ReadString() ) : null;
            this.ChapterActivation = br.ReadList( () => new ChapterActivationData( br ) );
            this.PlayfieldTypes = br.ReadList( () => br.ReadString() );
            this.Playfields = br.ReadList( () => br.ReadString() );
            this.PdaReferral = br.ReadList( () => br.ReadString() );
            this.ActivateChapterOnCompletion = br.ReadString();
            this.ActivateChapterOnSkip = br.ReadString();
            this.ActionTimeoutHours = br.ReadInt32();
            this.PlayerCredits = br.ReadInt32();
            this.TaskUINotation = version >= 5 ? br.ReadString() : null;

            var repeatConditionsExist = br.ReadBoolean();
            // A missing repeat block yields null, overwriting any previous value.
            this.RepeatConditions = repeatConditionsExist ? new RepeatData( br ) : null;

            var numTasks = br.ReadInt32();
            // Zero tasks give a null list, not an empty one.
            this.Tasks = numTasks > 0 ? new List<TaskData>() : null;
            for( int i = 0; i < numTasks; i++ )
            {
                this.Tasks.Add( new TaskData( br ) );
            }
        }

        /// <summary>
        /// For example, title "Intro" with two activations gives "Intro/ChapAct:2"; a null list
        /// leaves the count blank.
        /// </summary>
        public override string ToString() => $"{ChapterTitle}/ChapAct:{ChapterActivation?.Count}";

        /// <summary>
        /// Applies the given overrides for the data of this chapter.
        /// </summary>
        /// <param name="overrideData">The desired overrides as a mapping: PropertyName_from_ChapterData -> Override_string.</param>
        /// <returns>True if all given overrides could be applied. If false, no guarantee if other values have changed.</returns>
        public bool ApplyOverrides( IReadOnlyDictionary<string, string> overrideData )
        {
            // A null map counts as success, with nothing changed.
            if( overrideData == null ) return true;

            var success = true;
            foreach( var kvp in overrideData )
            {
                // Only Activatable and Visibility are handled; keys must match the property name
                // exactly.
                switch( kvp.Key )
                {
                case nameof( this.Activatable ):
                    // Enum.TryParse with this overload accepts names or numeric strings,
                    // case-sensitively. Because &= keeps success false once any entry fails, later
                    // entries are still parsed but no longer assigned.
                    success &= Enum.TryParse<ChapterRestriction>( kvp.Value, out var newActivatable );
                    if( !success ) break;
                    this.Activatable = newActivatable;
                    break;

                case nameof( this.Visibility ):
                    success &= Enum.TryParse<ChapterRestriction>( kvp.Value, out var newVisibility );
                    if( !success ) break;
                    this.Visibility = newVisibility;
                    break;

                default:
                    // Each unknown key logs its own error and makes the whole call return false,
                    // while earlier assignments stay in place.
                    EleonUtils.LogError( $"Unknown ChapterData target '{kvp.Key}'" );
                    success = false;
                    break;
                }
            }

            if( !success )
            {
                // One summary warning follows any per-key errors; a parse failure logs only this
                // warning.
                EleonUtils.LogWarning( "Chapter data override problem" );
            }

            return success;
        }
    }
}
