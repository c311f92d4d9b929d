namespace DrameTec.AlraRo
{
	using System;
	using System.Web.UI;
	using System.Web.UI.WebControls;

	/// <summary>
	/// The ClickEventHandler is the delegate that is used to specify the
	/// signature of the Click event.
	/// </summary>
	public delegate void ClickEventHandler(Object sender, System.EventArgs e);
}
