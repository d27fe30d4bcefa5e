/*
 * Plays sounds from an entity or a world position, and the positional overload takes an optional
 * range and a string id, the same kind of value that StopSound takes.
 */
using Eleon.Modding;
using UnityEngine;

namespace Eleon.Modding
{
    public interface ISoundPlayer
    {
        void PlaySound(int sourceEntityId, string clipName, SoundPlayMode playMode);
        void PlaySound(Vector3 sourcePos, string clipName, SoundPlayMode playMode, int minDistance = 1, int maxDistance = 200, string id = "");
        void StopSound(string id);
        void CleanUp();
    }


}
