using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;


namespace MyWebLibs.ServerControls
{
	/// <summary>
	/// Server control.
	/// </summary>
	[ToolboxData("<{0}:NamingPalceHolder runat=server></{0}:NamingPalceHolder>")]
	public class NamingPalceHolder : PlaceHolder, INamingContainer
	{

	}
}
