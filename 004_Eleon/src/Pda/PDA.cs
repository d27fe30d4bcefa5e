/*
 * Holds PDA chapter and task data together with its binary form. Each data class writes a leading
 * version number and then its fields in a fixed order, and its reading constructor or Read
 * consumes them in that same order, taking newer fields only when the stored version is high
 * enough. Writers always emit their latest version, while streams with an older version leave the
 * later fields at whatever they held before reading. Write and Read therefore have to change
 * together, with any new field added after the existing ones behind a higher version.
 * ChapterActivationData also maps legacy property values onto their replacements, and
 * ChapterNearPoiUnitData answers a radius check.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using Eleon.Pda;
using UnityEngine;

namespace Eleon.Pda
{
    public class RepeatData
    {
        public short NumRepeats { get; set; }
        public short Delay { get; set; }
        public short DelayAdd { get; set; }
        public short DelaySeconds { get; set; }
        public bool NoReminder { get; set; }

        public RepeatData() {}

        /// <summary>
        /// A version 1 stream ends after DelayAdd, so DelaySeconds stays 0 and NoReminder false;
        /// from version 2 both follow.
        /// </summary>
        public RepeatData(BinaryReader br)
        {
            byte vers = br.ReadByte();
            NumRepeats = br.ReadInt16();
            Delay      = br.ReadInt16();
            DelayAdd   = br.ReadInt16();

            if(vers >= 2)
            {
                DelaySeconds = br.ReadInt16();
                NoReminder   = br.ReadBoolean();
            }
        }

        public void Write(BinaryWriter bw)
        {
            // Always writes version 2 with all five fields, which is the layout the reading
            // constructor's version 2 branch expects.
            bw.Write((byte)2);
            bw.Write(NumRepeats);
            bw.Write(Delay);
            bw.Write(DelayAdd);
            bw.Write(DelaySeconds);
            bw.Write(NoReminder);
        }
    }
}

namespace Eleon.Pda
{
    public class ChapterActivationData
    {
        /// <summary>
        /// ActivationType and Distance are read only by CheckAndConvertFromLegacy; Write never
        /// stores them.
        /// </summary>
        [Obsolete] public GameEventType ActivationType { get; set; }
        [Obsolete] public int           Distance { get; set; }
        public bool?         ListVisibility { get; set; }

        public GameEventType Check { get; set; }

        public List<string>   Types { get; set; }
        public ListRequirement Required { get; set; }

        public List<string> Names { get; set; }
        public ListRequirement NamesRequired { get; set; }

        public int           Amount { get; set; }
        public int           Value { get; set; }
        public List<string>  RequiredInventory { get; set; }
        public GuidingType   Guiding { get; set; }
        public int           TriggerDistance { get; set; }

        /// <summary>
        /// The property initializer runs for every constructor, including the reading one, so data
        /// from versions below 3 keeps -1 here.
        /// </summary>
        [DefaultValue(-1)]
        public int GuidingDistance { get; set; } = -1;

        public string NotifyMessage { get; set; }

        public bool NoSkip { get; set; }
        public bool PopupActivatesChapter { get; set; }

        public enum MessageType
        {
            Info,
            MessageBox,
            Auto, 
            None,
        }

        public MessageType ActivationMessageType { get; set; }

        public bool HighPrio { get; set; }
        public int MessageTime { get; set; }

        /// <summary>
        /// Only this constructor sets both requirements to NeedOne; the reading constructor takes
        /// them from the stream, and for versions below 3 they keep the enum's default value.
        /// </summary>
        public ChapterActivationData()
        {
            NamesRequired = ListRequirement.NeedOne;
            Required = ListRequirement.NeedOne;
        }

        public ChapterActivationData(BinaryReader br) { Read(br); }

        /// <summary>
        /// A legacy value is copied only while its replacement is still zero: with Check None and
        /// ActivationType PlayerDied, Check becomes PlayerDied and a warning is logged, but if
        /// Check already holds a value, ActivationType is ignored without a warning. ListVisibility
        /// is reset to null whenever it is set.
        /// </summary>
        public void CheckAndConvertFromLegacy()
        {
            if(Check == GameEventType.None && ActivationType != GameEventType.None)
            {
                EleonUtils.LogWarning("PDA ChapterActivation legacy parameter: Please rename '" + nameof(ActivationType) + "' to '" + nameof(Check) + "'");
                Check = ActivationType;
            }

            if(TriggerDistance == 0 && Distance != 0)
            {
                EleonUtils.LogWarning("PDA ChapterActivation legacy parameter: Please rename '" + nameof(Distance) + "' to '" + nameof(TriggerDistance) + "'");
                TriggerDistance = Distance;
            }

            if(ListVisibility != null)
            {
                EleonUtils.LogWarning("PDA ChapterActivation: Please set the chapter's 'Visibility' instead of using the now ignored '" + nameof(ListVisibility) + "'");
                ListVisibility = null;
            }
        }

        public void Write(BinaryWriter bw)
        {
            // Version 4 layout: the first seven fields are what Read takes for any version, the
            // next group needs version 3 and the last two need version 4.
            byte cVersion = 4;

            bw.Write(cVersion);

            SharedUtils.Write(bw, Names, s => bw.Write(s));
            bw.Write(TriggerDistance);
            bw.Write((byte)Check);
            bw.Write(NotifyMessage ?? "");
            bw.Write((byte)ActivationMessageType);
            bw.Write(HighPrio);
            // Only the low byte survives, so a MessageTime of 300 is written as 44 and reads back
            // as 44.
            bw.Write((byte)MessageTime);

            SharedUtils.Write(bw, Types, s => bw.Write(s));
            // Each requirement is reduced to a bool that is true only for NeedAll, so any other
            // ListRequirement value reads back as NeedOne.
            bw.Write(Required == ListRequirement.NeedAll);
            bw.Write(NamesRequired == ListRequirement.NeedAll);        
            bw.Write(Amount);
            bw.Write(Value);
            SharedUtils.Write(bw, RequiredInventory, s => bw.Write(s));
            bw.Write((byte)Guiding);
            bw.Write(GuidingDistance);

            bw.Write(NoSkip);
            bw.Write(PopupActivatesChapter);
        }

        void Read(BinaryReader br)
        {
            byte vers = br.ReadByte();

            Names              = SharedUtils.ReadList(br, () => br.ReadString());
            TriggerDistance    = br.ReadInt32();
            Check              = (GameEventType)br.ReadByte();
            NotifyMessage      = br.ReadString();
            ActivationMessageType = (MessageType)br.ReadByte();
            HighPrio           = br.ReadBoolean();
            MessageTime        = br.ReadByte();

            if(3 <= vers)
            {
                Types           = SharedUtils.ReadList(br, () => br.ReadString());
                Required        = br.ReadBoolean() ? ListRequirement.NeedAll : ListRequirement.NeedOne;
                NamesRequired   = br.ReadBoolean() ? ListRequirement.NeedAll : ListRequirement.NeedOne;        
                Amount          = br.ReadInt32();
                Value           = br.ReadInt32();
                RequiredInventory = SharedUtils.ReadList(br, () => br.ReadString());
                Guiding         = (GuidingType)br.ReadByte();
                GuidingDistance = br.ReadInt32();
            }
            // Streams older than version 4 carry neither flag, so both are reset to false
            // explicitly.
            if(4 <= vers)
            {
                NoSkip               = br.ReadBoolean();
                PopupActivatesChapter = br.ReadBoolean();
            }
            else
                NoSkip = PopupActivatesChapter = false;
        }
    }
}

namespace Eleon.Pda
{
    public class ChapterNearPoiUnitData
    {
        /// <summary>
        /// The version goes out as a 4-byte int, unlike the single version byte used by the other
        /// classes here, so Read must take it with ReadInt32.
        /// </summary>
        const int cVers = 1;
        public List<string> PoiNames;
        public string UnitName;
        public Vector3 Position;
        public float Distance;
        public bool IsActive;

        public ChapterNearPoiUnitData(List<string> _poiNames, string _unitName, Vector3 _position, float _distance)
        {
            PoiNames = _poiNames;
            UnitName = _unitName;
            Position = _position;
            Distance = _distance;
        }

        public ChapterNearPoiUnitData(BinaryReader _br)
        {
            Read(_br);
        }

        /// <summary>
        /// Comparing squared lengths gives the same answer as comparing lengths without a square
        /// root. The test is strict: with Distance 10, an offset of (6, 8, 0) has sqrMagnitude 100
        /// and does not count as near. A negative Distance squares to the same radius as its
        /// positive value.
        /// </summary>
        public bool IsNear(Vector3 _position)
        {
            Vector3 delta = _position - Position;

            if(delta.sqrMagnitude < Distance * Distance)
                return true;

            return false;
        }

        public void Write(BinaryWriter _bw)
        {
            _bw.Write(cVers);
            SharedUtils.Write(_bw, PoiNames, n => _bw.Write(n));
            // A null UnitName is written as an empty string, so it reads back as an empty string
            // rather than null.
            _bw.Write(UnitName ?? "");
            SharedUtils.Write(_bw, Position);
            _bw.Write(Distance);
            _bw.Write(IsActive);
        }

        void Read(BinaryReader _br)
        {
            // Read has a single layout, so the version is consumed without being checked.
            int vers = _br.ReadInt32();
            PoiNames = SharedUtils.ReadList(_br, () => _br.ReadString());
            UnitName = _br.ReadString();
            Position = SharedUtils.ReadVector3(_br);
            Distance = _br.ReadSingle();
            IsActive = _br.ReadBoolean();
        }
    }
}

namespace Eleon.Pda
{
    public class ChapterCategoryComparer : IEqualityComparer<ChapterCategory>
    {
        public static readonly ChapterCategoryComparer Instance = new ChapterCategoryComparer();

        /// <summary>
        /// Equality uses the == operator, and GetHashCode returns the value cast to int, so equal
        /// values always hash alike.
        /// </summary>
        public bool Equals(ChapterCategory a, ChapterCategory b)
        {
            return a == b;
        }

        public int GetHashCode(ChapterCategory a)
        {
            return (int)a;
        }
    }
}

namespace Eleon.Pda
{
    /// <summary>
    /// Serialized with a version 3 layout; it carries a task's texts, signals, rewards, actions and
    /// op lists, and links to its parent through ParentId.
    /// </summary>
    public class TaskData : IParentLink
    {
        public string TaskTitle { get; set; }
        public bool DisplayTitle { get; set; }
        public string Headline { get; set; }
        public string PictureFile { get; set; }
        public float StartDelay { get; set; }
        public string StartMessage { get; set; }
        public string CompletedMessage { get; set; }

        public List<RewardData>    Rewards { get; set; }
        public List<string>        RewardedChapters { get; set; }
        public List<string>        RewardedTasks { get; set; }

        public SignalDescriptor    OnActivateSignal { get; set; }
        public SignalDescriptor    OnDeactivateSignal { get; set; }
        public SignalDescriptor    OnCompleteSignal { get; set; }

        public bool                OnlyVisibleWhenRewarded { get; set; }

        public List<string>        OnActivatePlayerOps { get; set; }
        public List<string>        OnActivatePlayfieldOps { get; set; }
        public List<string>        OnActivateUIOps { get; set; }
        public List<string>        OnDeactivatePlayerOps { get; set; }
        public List<string>        OnDeactivatePlayfieldOps { get; set; }
        public List<string>        OnDeactivateUIOps { get; set; }
        public List<string>        OnCompletePlayerOps { get; set; }
        public List<string>        OnCompletePlayfieldOps { get; set; }
        public List<string>        OnCompleteUIOps { get; set; }
        public List<string>        OnCompletePdaDataOps { get; set; }

        public bool                   HasUniqueItems { get; set; }
        public List<ActionData>       Actions { get; set; }

        public int                    Id { get; set; }
        public ulong                  LongId;
        public ulong                  ParentId;

        /// <summary>
        /// Parent satisfies IParentLink by returning ParentId. Write and Read do not touch Id,
        /// LongId or ParentId, so on a freshly read task they stay at their defaults.
        /// </summary>
        public ulong Parent => ParentId;

        public TaskData()
        {
            // One descriptor each: a shared one would make an edit of one signal change all three.
            OnActivateSignal   = new SignalDescriptor();
            OnDeactivateSignal = new SignalDescriptor();
            OnCompleteSignal   = new SignalDescriptor();
            DisplayTitle       = true;
        }

        /// <summary>
        /// This constructor bypasses the parameterless one, but Read assigns DisplayTitle and all
        /// three signal descriptors from the stream, so none of them is left unset.
        /// </summary>
        public TaskData(BinaryReader br) { Read(br); }

        public void Write(BinaryWriter bw)
        {
            // Within the version 3 layout, the UI op lists come after every player and playfield
            // op list, which is the order Read expects.
            bw.Write((byte)3);
            bw.Write(TaskTitle ?? "");
            bw.Write(DisplayTitle);
            bw.Write(Headline ?? "");
            bw.Write(PictureFile ?? "");
            bw.Write(StartDelay);
            bw.Write(StartMessage ?? "");
            bw.Write(CompletedMessage ?? "");

            OnActivateSignal.Write(bw);
            OnDeactivateSignal.Write(bw);
            OnCompleteSignal.Write(bw);

            SharedUtils.Write(bw, Rewards, elem => elem.Write(bw));
            SharedUtils.Write(bw, RewardedChapters, e => bw.Write(e));
            SharedUtils.Write(bw, RewardedTasks, e => bw.Write(e));

            // A null Actions list is written as a count of 0.
            int numActions = Actions != null ? Actions.Count : 0;
            bw.Write(numActions);

            if(0 < numActions)
                foreach(ActionData act in Actions)
                    act.Write(bw);

            SharedUtils.Write(bw, OnActivatePlayerOps, elem => bw.Write(elem));
            SharedUtils.Write(bw, OnActivatePlayfieldOps, elem => bw.Write(elem));
            SharedUtils.Write(bw, OnDeactivatePlayerOps, elem => bw.Write(elem));
            SharedUtils.Write(bw, OnDeactivatePlayfieldOps, elem => bw.Write(elem));
            SharedUtils.Write(bw, OnCompletePlayerOps, elem => bw.Write(elem));
            SharedUtils.Write(bw, OnCompletePlayfieldOps, elem => bw.Write(elem));
            SharedUtils.Write(bw, OnActivateUIOps, elem => bw.Write(elem));
            SharedUtils.Write(bw, OnDeactivateUIOps, elem => bw.Write(elem));
            SharedUtils.Write(bw, OnCompleteUIOps, elem => bw.Write(elem));

            bw.Write(HasUniqueItems);
        }

        public void Read(BinaryReader br)
        {
            byte vers = br.ReadByte();

            TaskTitle        = br.ReadString();
            DisplayTitle     = br.ReadBoolean();
            Headline         = br.ReadString();
            PictureFile      = br.ReadString();
            StartDelay       = br.ReadSingle();
            StartMessage     = br.ReadString();
            CompletedMessage = br.ReadString();

            OnActivateSignal   = new SignalDescriptor(br);
            OnDeactivateSignal = new SignalDescriptor(br);
            OnCompleteSignal   = new SignalDescriptor(br);

            // Rewards appear in every version; RewardedChapters and RewardedTasks appear only from
            // version 3 on, and otherwise keep the value they had before Read, which is null under
            // the reading constructor.
            Rewards = SharedUtils.ReadList(br, () => new RewardData(br));

            if(3 <= vers)
            {
                RewardedChapters = SharedUtils.ReadList(br, () => br.ReadString());
                RewardedTasks    = SharedUtils.ReadList(br, () => br.ReadString());
            }

            int actionTotal = br.ReadInt32();
            // A count of 0 yields null rather than an empty list, so an empty Actions list that is
            // written out reads back as null.
            Actions = actionTotal > 0 ? new List<ActionData>() : null;

            for(int i = 0; i < actionTotal; i++)
                Actions.Add(new ActionData(br));

            OnActivatePlayerOps      = SharedUtils.ReadList(br, () => br.ReadString());
            OnActivatePlayfieldOps   = SharedUtils.ReadList(br, () => br.ReadString());
            OnDeactivatePlayerOps    = SharedUtils.ReadList(br, () => br.ReadString());
            OnDeactivatePlayfieldOps = SharedUtils.ReadList(br, () => br.ReadString());

            OnCompletePlayerOps     = SharedUtils.ReadList(br, () => br.ReadString());
            OnCompletePlayfieldOps  = SharedUtils.ReadList(br, () => br.ReadString());

            // The UI op lists exist only from version 2 on, while HasUniqueItems follows in every
            // version.
            if(2 <= vers)
            {
                OnActivateUIOps         = SharedUtils.ReadList(br, () => br.ReadString());
                OnDeactivateUIOps       = SharedUtils.ReadList(br, () => br.ReadString());
                OnCompleteUIOps         = SharedUtils.ReadList(br, () => br.ReadString());
            }
            HasUniqueItems              = br.ReadBoolean();
        }
    }
}
