using System.Web.UI.WebControls;

namespace CustomControls.Validators
{
	/// <summary>
	/// Base of the Simple*Validator1 family: the validator checks on the server only, so no client
	/// script or client attributes are rendered.
	/// </summary>
	public abstract class SimpleBaseValidator1 : BaseValidator
	{
		protected override bool DetermineRenderUplevel()
		{
			return false;
		}
	}
}
