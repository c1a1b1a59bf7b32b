/*
 * Server-side validator that passes the ControlToValidate control's value to ServerValidate
 * subscribers and reports their verdict, throwing when the value cannot be read.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Validators
{
	[ToolboxData("<{0}:SimpleCustomValidator1 runat=server ErrorMessage=\"SimpleCustomValidator1\"></{0}:SimpleCustomValidator1>")]
	public class SimpleCustomValidator1 : CustomControls.Validators.SimpleBaseValidator1
	{
		public event ServerValidateEventHandler ServerValidate;
		
		// 유효성 검사 수행
		protected override bool EvaluateIsValid()
		{
			string value = GetControlValidationValue(this.ControlToValidate);			
			if(value == null)
				throw new Exception("ControlToValidate에 설정한 컨트롤에서 유효성 검사를 할 수 없습니다.");

			// 사용자 정의로 데이터 검사
			ServerValidateEventArgs e = new ServerValidateEventArgs(value, this.IsValid);

			// With no subscriber the value is accepted; with several, each sees the same args and
			// the IsValid left by the last one is returned.
			if(ServerValidate != null)
			{
				ServerValidate(this, e);
				return e.IsValid;
			}	

			return true;
		}
	}
}
