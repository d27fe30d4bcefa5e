/*
 * Callback for raw mod data, with its sender and playfield name.
 */
namespace Eleon.Modding
{
	public delegate void ModDataReceivedDelegate(string sender, string playfieldName, byte[] data);
}
