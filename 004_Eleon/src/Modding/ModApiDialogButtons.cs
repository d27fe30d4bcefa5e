namespace Eleon.Modding
{
	/// <summary>
	/// A selection of standard buttons or button sets for dialogs
	/// </summary>
	public enum ModApiDialogButtons
	{
		/// <summary>
		/// No positive button, just a 'Close'
		/// </summary>
		Ok = 0,

		Cancel = 1,

		/// <summary>
		/// Two buttons. Exit the game, stay here
		/// </summary>
		Quit = 2,

		/// <summary>
		/// Two buttons. Get changes and leave; leave without changes
		/// </summary>
		Ok_Cancel = 3,

		/// <summary>
		/// Two buttons. Set... and leave; leave without changes
		/// </summary>
		Set_Cancel = 4,

		Yes_No = 5,

		/// <summary>
		/// Two buttons. Go to the next mod dialog; don't use our settings
		/// </summary>
		Skip_LetsGo = 6,

		/// <summary>
		/// One button. Go to the next mod dialog
		/// </summary>
		LetsGo = 7,

		/// <summary>
		/// Two buttons. Go to the next mod dialog; don't load the mod
		/// </summary>
		Accept_Decline = 8,

		/// <summary>
		/// NO button. Dialog window only
		/// </summary>
		None = 9,


	}


}
