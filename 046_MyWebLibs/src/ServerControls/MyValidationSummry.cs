/*
 * Renders nothing at run time but registers a submit-time client script on browsers judged
 * uplevel. The script alerts the first invalid validator's message and focuses its input.
 * OnPreRender sets the flag that makes Render silent. When Render runs without a preceding
 * OnPreRender, the control's ID is written instead.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace MyWebLibs.ServerControls
{
	/// <summary>
	/// Server control.
	/// </summary>
	[ToolboxData("<{0}:MyValidationSummry runat=server></{0}:MyValidationSummry>")]
	public class MyValidationSummry : WebControl
	{
		private bool isRuntime = false;
		/// <summary>
		/// Walks the Page_Validators array from ASP.NET's client validation and stops at the first
		/// invalid entry. It focuses that entry's input only when controltovalidate is defined.
		/// </summary>
		private string MyValidationSummryScript = @"
<script language=""javascript"">
<!--
function MyValidationSummaryOnSubmit() {
    var i;
    for (i = 0; i < Page_Validators.length; i++) {
        if (!Page_Validators[i].isvalid) {
			//에러메세지 박스
            alert(Page_Validators[i].errormessage);
			//해당 컨트롤로 입력 포커스를 준다
			if (typeof(Page_Validators[i].controltovalidate) != ""undefined"") 
				document.getElementById(Page_Validators[i].controltovalidate).focus();
			
            return;
        }
   }
}
//-->
</script>
		";

		/// <summary>
		/// Uplevel means W3C DOM major version 1 or higher and ECMAScript 1.2 or higher. Without a
		/// page or request it returns false.
		/// </summary>
		protected virtual bool DetermineRenderUplevel() 
		{
			Page currentPage = this.Page;
			if (currentPage == null || currentPage.Request == null)
				return false;

			return currentPage.Request.Browser.W3CDomVersion.Major >= 1 &&
				(currentPage.Request.Browser.EcmaScriptVersion.CompareTo(new Version(1,2)) >= 0);
		}

		protected override void OnPreRender(EventArgs e)
		{
			base.OnPreRender(e);
			this.isRuntime = true;
			// Both registrations share one key, so several instances on a page add the script and
			// submit call only once.
			if(DetermineRenderUplevel() && !Page.IsClientScriptBlockRegistered("MyValidationSummryScript")) 
			{
				Page.RegisterClientScriptBlock("MyValidationSummryScript", this.MyValidationSummryScript); 
				Page.RegisterOnSubmitStatement("MyValidationSummryScript", "MyValidationSummaryOnSubmit();");
			}
		}

		/// <summary>
		/// Render this control to the output parameter specified.
		/// </summary>
		/// <param name="writer"> The HTML writer to write out to </param>
		protected override void Render(HtmlTextWriter writer)
		{
			if(!this.isRuntime)
				writer.Write(this.ID);
		}

	}
}
