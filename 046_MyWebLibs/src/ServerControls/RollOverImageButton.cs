/*
 * An image button that sets its own src to a hover image on mouse-over and back to ImageUrl on
 * mouse-out. It does this only when rollover is enabled, both URLs are set, and the browser
 * reports W3C DOM 1 and ECMAScript 1.2 or later. OnPreRender marks the control as running, adds
 * the hover URL to the page-wide preload array and registers the preload startup script once per
 * page; AddAttributesToRender then writes the inline handlers. Both URLs pass through
 * RealImagePath, so paths starting with ~ resolve against the application path.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.Design;
using System.ComponentModel;
using System.Drawing.Design;

using MyWebLibs.Utilities;

namespace MyWebLibs.ServerControls
{
	[ToolboxData("<{0}:RollOverImageButton runat=server></{0}:RollOverImageButton>")]
	public class RollOverImageButton : System.Web.UI.WebControls.ImageButton
	{
		private string _ImageUrlOver = String.Empty;
		private bool _RoolOver = true;

		/// <summary>
		/// Stays false until OnPreRender runs, which keeps DetermineRenderUplevel from reading
		/// Page.Request before then.
		/// </summary>
		private bool isRuntime = false;

		[Category("Appearance"),Description("롤오버 이미지."),
		EditorAttribute("System.Web.UI.Design.ImageUrlEditor, System.Design", typeof(UITypeEditor))]
		public string ImageUrlOver
		{
			set{_ImageUrlOver = value;}
			get{return _ImageUrlOver;}
		}

		[Category("Behavior"),Description("롤오버 여부."),
		DefaultValue(true)]
		public bool RollOver
		{
			set{_RoolOver = value;}
			get{return _RoolOver;}
		}

		private const string ImagePreloadScript = @"
<script language=""javascript"">
<!--
function __preloadImages(a) {
	var d=document; 

  	if(!d.MM_p) d.MM_p=new Array();
	var i;
	var j=d.MM_p.length;
	
	for(i=0; i<a.length; i++){
		d.MM_p[j]=new Image; 
		d.MM_p[j++].src=a[i];
	}
}

if(typeof(aPreloadIMages) != ""undefined"")
{
	__preloadImages(aPreloadIMages);
}
//-->
</script>
		";

		protected override void OnPreRender(EventArgs e)
		{
			base.OnPreRender (e);
			isRuntime = true;
			
			if (CanRollOver() && DetermineRenderUplevel())
			{
				this.Page.RegisterArrayDeclaration("aPreloadIMages", "\"" + CommonMethods.RealImagePath(_ImageUrlOver) + "\"");
				// The key and script text are identical to those in RollOverHyperLink, so a page
				// mixing both controls registers the preload script once and it reads the shared
				// aPreloadIMages array.
				if (!this.Page.IsStartupScriptRegistered("ImagePreloadScript")) this.Page.RegisterStartupScript("ImagePreloadScript", ImagePreloadScript);
			}
		}

		protected override void AddAttributesToRender(HtmlTextWriter writer)
		{
			base.AddAttributesToRender (writer);

			if (CanRollOver() && DetermineRenderUplevel())
			{
				// The handler sets this.src directly because the button renders as an image input
				// element, so no helper script is needed.
				writer.AddAttribute("onMouseOver", "this.src='" + CommonMethods.RealImagePath(_ImageUrlOver) + "';");
				writer.AddAttribute("onMouseOut", "this.src='" + CommonMethods.RealImagePath(this.ImageUrl) + "'");
			}
		}

		private bool CanRollOver()
		{
			return (_RoolOver && !_ImageUrlOver.Equals(String.Empty) && !this.ImageUrl.Equals(String.Empty));
		}

		protected virtual bool DetermineRenderUplevel()
		{
			if (!isRuntime)
				return false;

			HttpBrowserCapabilities bc = Page.Request.Browser;			

			return (bc.W3CDomVersion.Major >= 1 && bc.EcmaScriptVersion.CompareTo(new Version(1, 2)) >= 0);
		}

	}
}
