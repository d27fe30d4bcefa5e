/*
 * Callback for raw bytes tied to a player's entity id.
 */
namespace Eleon.Modding
{
	public delegate void PlayerDataReceivedDelegate(string sender, int playerEntityId, byte[] data);
}
