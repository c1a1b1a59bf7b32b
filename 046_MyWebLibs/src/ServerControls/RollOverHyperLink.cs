/*
 * A hyperlink control that swaps the image inside its anchor on mouse-over and mouse-out. It does
 * this only when rollover is enabled, both image URLs are set, and the request's browser reports
 * W3C DOM 1 and ECMAScript 1.2 or later. During pre-render it appends the hover URL to a page-wide
 * client array and registers two shared startup scripts once per page: one preloads every URL in
 * that array, the other sets the src of the anchor's IMG children. At render time it writes inline
 * handlers calling that function with the hover and normal URLs, both resolved through
 * RealImagePath.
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
	[ToolboxData("<{0}:RollOverHyperLink runat=server></{0}:RollOverHyperLink>")]
	public class RollOverHyperLink : System.Web.UI.WebControls.HyperLink
	{
		private string _ImageUrlOver = String.Empty;
		private bool _RoolOver = true;


		/// <summary>
		/// Set only in OnPreRender. While it is false, DetermineRenderUplevel returns false without
		/// touching Page.Request, so rendering that never went through pre-render emits no rollover
		/// handlers.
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

		private const string setHyplinkImageScript = @"
<SCRIPT LANGUAGE=""JavaScript"">
<!--
function __setHyplinkImage(parentObj, image)
{
	var oChildren = parentObj.children;
	for(i=0;i<oChildren.length;i++)	{
		var childObj = oChildren.item(i);
		if (childObj.tagName == ""IMG"") {
			childObj.src = image;
		}
	}
}
//-->
</SCRIPT>
	";

		protected override void OnPreRender(EventArgs e)
		{
			base.OnPreRender (e);
			isRuntime = true;

			if (CanRollOver() && DetermineRenderUplevel())
			{
				// RegisterArrayDeclaration appends to one array per page, so each rollover control
				// adds its own hover URL and the preload script loads them all.
				this.Page.RegisterArrayDeclaration("aPreloadIMages", "\"" + CommonMethods.RealImagePath(_ImageUrlOver) + "\"");
				if (!this.Page.IsStartupScriptRegistered("ImagePreloadScript")) this.Page.RegisterStartupScript("ImagePreloadScript", ImagePreloadScript);
				if (!this.Page.IsStartupScriptRegistered("setHyplinkImageScript")) this.Page.RegisterStartupScript("setHyplinkImageScript", setHyplinkImageScript);
			}
		}

		protected override void AddAttributesToRender(HtmlTextWriter writer)
		{
			base.AddAttributesToRender (writer);

			if (CanRollOver() && DetermineRenderUplevel())
			{
				// __setHyplinkImage changes the src of every IMG child of the anchor, so the swap
				// only shows when the link renders an image, which HyperLink does when ImageUrl is
				// set.
				writer.AddAttribute("onMouseOver", "__setHyplinkImage(this,'" + CommonMethods.RealImagePath(_ImageUrlOver) + "');");
				writer.AddAttribute("onMouseOut", "__setHyplinkImage(this,'" + CommonMethods.RealImagePath(ImageUrl) + "');");
			}
		}

		private bool CanRollOver()
		{
			return (_RoolOver && !_ImageUrlOver.Equals(String.Empty) && !ImageUrl.Equals(String.Empty));
		}

		protected virtual bool DetermineRenderUplevel()
		{
			if (!isRuntime)
				return false;

			HttpBrowserCapabilities bc = Page.Request.Browser;			

			// For example, a browser reporting DOM 1.0 and ECMAScript 1.5 passes, while ECMAScript
			// 1.1 compares below 1.2 and gets a plain link with no handlers.
			return (bc.W3CDomVersion.Major >= 1 && bc.EcmaScriptVersion.CompareTo(new Version(1, 2)) >= 0);
		}


	}
}
