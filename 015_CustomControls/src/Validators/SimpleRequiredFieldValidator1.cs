/*
 * Server-side required-field check: input counts as missing when, after trimming, it equals
 * InitialValue, and a control whose value cannot be read causes an exception.
 */
using System;
using System.Web.UI;
using System.ComponentModel;

namespace CustomControls.Validators
{
	[ToolboxData("<{0}:SimpleRequiredFieldValidator1 runat=server ErrorMessage=\"SimpleRequiredFieldValidator1\"></{0}:SimpleRequiredFieldValidator1>")]
	public class SimpleRequiredFieldValidator1 : CustomControls.Validators.SimpleBaseValidator1
	{
		[DefaultValue(""), Category("Behavior")]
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

		protected override bool EvaluateIsValid()
		{
			string value = GetControlValidationValue(this.ControlToValidate);
			
			// 원래는 Form에 입력된 데이터를 가져오도록 되어 있으나...
			if(value == null)
				throw new Exception("ControlToValidate에 설정한 컨트롤에서 유효성 검사를 할 수 없습니다.");

			// The comparison is ordinal and case-sensitive, so with InitialValue "Select", "
			// Select " fails but "select" passes.
			return !value.Trim().Equals(InitialValue.Trim());
		}
	}
}
