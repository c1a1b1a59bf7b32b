using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Validators
{
	/// <summary>
	/// Base of the Simple*Validator2 family: on an uplevel browser RenderUplevel is true, the
	/// validation script is registered and the subclasses add their client attributes to the tag.
	/// The script reads them as properties of the span, so each is also registered as one.
	/// </summary>
	public abstract class SimpleBaseValidator2 : BaseValidator
	{
		protected override void Render(HtmlTextWriter writer)
		{
			base.Render(RenderUplevel ? new ExpandoWriter(this, writer) : writer);
		}

		private class ExpandoWriter : HtmlTextWriter
		{
			private Control validator;

			public ExpandoWriter(Control validator, HtmlTextWriter writer) : base(writer)
			{
				this.validator = validator;
			}

			public override void AddAttribute(string name, string value)
			{
				validator.Page.ClientScript.RegisterExpandoAttribute(validator.ClientID, name, value);
				base.AddAttribute(name, value);
			}
		}
	}
}
