/*
 * Regular-expression validator that checks the whole ControlToValidate value on the server and,
 * for uplevel rendering, writes the pattern and the client evaluation function name as attributes
 * for client script to use.
 */
using System;
using System.Web;
using System.Drawing.Design;
using System.Web.UI;
using System.ComponentModel;
using System.Text.RegularExpressions;

namespace CustomControls.Validators
{
	[ToolboxData("<{0}:SimpleRegexValidator2 runat=server ErrorMessage=\"SimpleRequiredFieldValidator1\"></{0}:SimpleRegexValidator2>")]
	public class SimpleRegexValidator2 : CustomControls.Validators.SimpleBaseValidator2
	{
		// 정규식 표현
		[Category("Behavior")]
		[Editor("System.Web.UI.Design.WebControls.RegexTypeEditor,System.Design", typeof(UITypeEditor))]
		[DefaultValue("")]
		public string ValidationExpression
		{
			get
			{
				object obj = ViewState["ValidationExpression"];
				return (obj == null) ? String.Empty : (String)obj;
			}
			set
			{
				try
				{
					// Parsing the pattern against an empty string rejects an invalid or null
					// expression before it reaches ViewState.
					Regex.IsMatch(String.Empty, value);
				}
				catch(Exception ex)
				{
					throw new HttpException("표현식이 잘못 되었습니다.", ex);
				}

				ViewState["ValidationExpression"] = value;
			}
		}

		// 유효성 체크하는 자바 스크립트 함수 추가
		protected override void AddAttributesToRender(HtmlTextWriter writer)
		{
			base.AddAttributesToRender(writer);

			if(RenderUplevel)
			{
				writer.AddAttribute("evaluationfunction", "RegularExpressionValidatorEvaluateIsValid");

				// An empty expression emits no validationexpression attribute.
				if(ValidationExpression.Length > 0)
					writer.AddAttribute("validationexpression", ValidationExpression);
			}					
		}

		// 유효성 검사 수행
		protected override bool EvaluateIsValid()
		{
			string value = GetControlValidationValue(this.ControlToValidate);

			// Blank input passes; the full-length check below rejects partial matches such as "12"
			// found in "12a".
			if(value == null || value.Length == 0)
				return true;

			Match m = Regex.Match(value, ValidationExpression);

			return m.Success && m.Index == 0 && m.Length == value.Length;
		}
	}
}
