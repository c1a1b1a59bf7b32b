/*
 * Custom validator with a client side: for uplevel rendering it writes attributes naming the
 * client evaluation function and an optional user function, while EvaluateIsValid on the server
 * raises ServerValidate with the control's value and returns the handlers' IsValid.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel;

namespace CustomControls.Validators
{
	[ToolboxData("<{0}:SimpleCustomValidator2 runat=server ErrorMessage=\"SimpleCustomValidator1\"></{0}:SimpleCustomValidator2>")]
	public class SimpleCustomValidator2 : CustomControls.Validators.SimpleBaseValidator2
	{
		public event ServerValidateEventHandler ServerValidate;

		// 유효성 체크하는 자바 스크립트 함수 이름
		// 기본적으로는 CustomValidatorEvaluateIsValid() 함수를
		// 사용하도록 되어 있음
		[DefaultValue(""), Category("Behavior")]		
		public string ClientValidationFunction
		{
			get
			{
				object obj = ViewState["ClientValidationFunction"];
				// A value that was never stored reads back as an empty string, which
				// AddAttributesToRender treats as not configured.
				return (obj == null) ? String.Empty : (String)obj;
			}
			set
			{
				ViewState["ClientValidationFunction"] = value;
			}
		}

		protected override void AddAttributesToRender(HtmlTextWriter writer)
		{
			base.AddAttributesToRender(writer);

			if(RenderUplevel)
			{
				writer.AddAttribute("evaluationfunction", "CustomValidatorEvaluateIsValid");

				// The clientvalidationfunction attribute is left out entirely when the property is
				// empty.
				if(ClientValidationFunction.Length > 0)
					writer.AddAttribute("clientvalidationfunction", ClientValidationFunction);
			}					
		}

		// 유효성 체크
		protected override bool EvaluateIsValid()
		{	
			// ControlToValidate 속성에 설정한 컨트롤에 입력된 데이터를 가져옴
			string value = GetControlValidationValue(this.ControlToValidate);
			
			if(value == null)
				throw new Exception("ControlToValidate에 설정한 컨트롤에서 유효성 검사를 할 수 없습니다.");

			// 사용자 정의로 데이터 검사
			ServerValidateEventArgs e = new ServerValidateEventArgs(value, this.IsValid);

			// No handler means the input passes; a null control value has already thrown above.
			if(ServerValidate != null)
			{
				ServerValidate(this, e);
				return e.IsValid;
			}

			return true;
		}
	}
}
