namespace Eleon.Modding
{
	/// <summary>
	/// The posible position of dialog buttons
	/// </summary>
	public enum ModApiDialogPosition
	{
		Left	= 0,
		Mid		= 1,
		Right	= 2,

		Positive = 0,
		Cancel = 2,
	}



}
