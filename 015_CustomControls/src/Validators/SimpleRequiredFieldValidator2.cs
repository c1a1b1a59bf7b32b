/*
 * Required-field validator whose server check compares the trimmed input with InitialValue and
 * whose uplevel rendering passes InitialValue to the client-side required-field function.
 */
using System;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Validators
{
	[ToolboxData("<{0}:SimpleRequiredFieldValidator2 runat=server ErrorMessage=\"SimpleRequiredFieldValidator1\"></{0}:SimpleRequiredFieldValidator2>")]
	public class SimpleRequiredFieldValidator2 : CustomControls.Validators.SimpleBaseValidator2
	{
		[Category("Behavior"), DefaultValue("")]		
		public string InitialValue
		{
			get
			{
				object obj = ViewState["InitialValue"];
				return (obj == null) ? String.Empty : (String)obj;
			}
			set
			{
				ViewState["InitialValue"] = value;
			}
		}

		protected override void AddAttributesToRender(HtmlTextWriter writer)
		{
			base.AddAttributesToRender(writer);

			if(RenderUplevel)
			{
				writer.AddAttribute("evaluationfunction", "RequiredFieldValidatorEvaluateIsValid");
				// This attribute is written even when InitialValue is empty, so the client always
				// has a value to compare with.
				writer.AddAttribute("initialvalue", InitialValue);
			}					
		}

		protected override bool EvaluateIsValid()
		{
			string value = GetControlValidationValue(this.ControlToValidate);
			
			if(value == null)
				throw new Exception("ControlToValidate에 설정한 컨트롤에서 유효성 검사를 할 수 없습니다.");

			// Both sides are trimmed, so whitespace-only input equals an empty InitialValue and is
			// invalid.
			return !value.Trim().Equals(InitialValue.Trim());
		}
	}
}
