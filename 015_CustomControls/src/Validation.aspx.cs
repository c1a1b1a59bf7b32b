using System.Web.UI.WebControls;

namespace CustomControls
{
	/// <summary>
	/// Places each validator once, each on its own text box; the button posts the page back and
	/// runs them.
	/// </summary>
	public class Validation : System.Web.UI.Page
	{
		// The custom validators pass input of 4 or more characters.
		protected void CheckLength(object source, ServerValidateEventArgs args)
		{
			args.IsValid = args.Value.Length >= 4;
		}
	}
}
