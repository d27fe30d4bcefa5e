/*
 * Modes passed to ISoundPlayer.PlaySound: a one-shot sound or a loop phase.
 */
namespace Eleon.Modding
{
	public enum SoundPlayMode
	{
		OneShot = 0,

		LoopStart = 1,
		Loop = 2,
		LoopEnd = 3,
		LoopStop = 4
	}
}
