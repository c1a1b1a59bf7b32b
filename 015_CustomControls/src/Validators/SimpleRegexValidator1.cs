/*
 * Validator that accepts the ControlToValidate value only when ValidationExpression matches the
 * whole text; the pattern is checked on assignment and kept in ViewState.
 */
using System;
using System.Web;
using System.Web.UI;
using System.ComponentModel;
using System.Drawing.Design;
using System.Text.RegularExpressions;

namespace CustomControls.Validators
{
	[ToolboxData("<{0}:SimpleRegexValidator1 runat=server ErrorMessage=\"SimpleRequiredFieldValidator1\"></{0}:SimpleRegexValidator1>")]
	public class SimpleRegexValidator1 : CustomControls.Validators.SimpleBaseValidator1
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
					// Matching an empty string forces the pattern to be parsed, so a bad or null
					// pattern throws here and is never stored.
					Regex.IsMatch(String.Empty, value);
				}
				catch(Exception ex)
				{
					throw new HttpException("표현식이 잘못 되었습니다.", ex);
				}

				ViewState["ValidationExpression"] = value;
			}
		}

		// 유효성 검사 수행
		protected override bool EvaluateIsValid()
		{
			string value = GetControlValidationValue(this.ControlToValidate);
			if(value == null || value.Length == 0)
				return true;

			Match m = Regex.Match(value, ValidationExpression);

			// Requiring index 0 and full length rejects partial matches: \d+ against "12a" matches
			// "12", length 2 rather than 3, so it fails.
			return m.Success && m.Index == 0 && m.Length == value.Length;
		}
	}
}
