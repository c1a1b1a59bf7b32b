/*
 * Renders a user's avatar as stacked image layers inside a positioned div, optionally framed and
 * draggable. The host sets the write-only properties before Load, and Page_Load then reads layers
 * from AvatarDB. It uses the user's own layers, or the default set when the user has none, plus
 * one expression layer when Expression is non-zero. Each layer becomes an absolutely positioned
 * DIV at 0,0 whose z-index is its LayerNum, so all images overlap and stack by that number. When
 * Dragable is true, a client script is registered and a mousedown on the outer table starts moving
 * the whole div.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using PelvoRa.Components;
using MyWebLibs;
using System.Data.SqlClient;
using System.Security.Cryptography;

namespace PelvoRa.Avatar
{
	/// <summary>
	///		AvatarPlugIn의 요약 설명입니다.
	/// </summary>
	public abstract class AvatarPlugIn : System.Web.UI.UserControl
	{
		protected System.Web.UI.HtmlControls.HtmlGenericControl divBox;
		protected System.Web.UI.WebControls.PlaceHolder plachdrDiv;
		protected System.Web.UI.WebControls.Label lblCaption;
		protected System.Web.UI.HtmlControls.HtmlTable tableOuter;
		protected System.Web.UI.HtmlControls.HtmlTable tableInner;
		protected System.Web.UI.HtmlControls.HtmlTableCell cellInner;	
		
		/// <summary>
		/// "false" in any letter case drops padding and colours; any other value gives the outer
		/// table 1-pixel padding, so its blue background shows as a thin frame around the grey
		/// inner table and white cell.
		/// </summary>
		public string ViewFrame
		{
			set
			{
				if (value.ToLower() == "false")
				{
					tableOuter.CellSpacing = 0;
					tableOuter.CellPadding = 0;
					tableOuter.BgColor = string.Empty;
					tableInner.BgColor = string.Empty;
					cellInner.BgColor = string.Empty;
				}
				else
				{
					tableOuter.CellSpacing = 0;
					tableOuter.CellPadding = 1;
					tableOuter.BgColor = "#83a8d6";
					tableInner.BgColor = "#bababa";
					cellInner.BgColor = "#ffffff";
				}
			}
		}

		public bool Dragable
		{
			get{return _dragable;}
			set{_dragable = value;}
		}

		public string UserID{set{_userId=value;}}
		/// <summary>
		/// Convert.ToInt32 parses the string: a null value gives 0 (no expression layer), and a
		/// non-numeric value throws FormatException.
		/// </summary>
		public string Expression{set{ _expression=Convert.ToInt32(value);}}
		/// <summary>
		/// These setters write straight into the child controls and the div style, so the values
		/// land in the rendered markup rather than in fields.
		/// </summary>
		public string OnClick{set{tableOuter.Attributes["onclick"]=value;}}
		public string Left{set{this.divBox.Style["left"]=value;}}
		public string Top{set{this.divBox.Style["top"]=value;}}
		public string Caption{set{lblCaption.Text=value;}}
		public string Position{set{this.divBox.Style["position"]=value;}}

		/// <summary>
		/// Zero means no expression layer is added in Page_Load.
		/// </summary>
		private int _expression=0;
		/// <summary>
		/// While this stays empty, Page_Load adds no layers and registers no drag script.
		/// </summary>
		private string _userId=string.Empty;
		private bool _dragable=false;
		/// <summary>
		/// On mousedown the script stores the mouse start and the div's start; each mousemove then
		/// sets the div to start plus mouse offset, e.g. left 100, mouse down at x 50, moved to x
		/// 80 gives pixelLeft 130. Mouseup clears the flag, but only where document.all exists.
		/// </summary>
		private string scriptDragAvatar=
@"
<SCRIPT language=""JavaScript"">
<!--
var dragItem;
var dragApproved=false;

//마우스가 움직이면 호출된다.
function drag_dropie()
{
	//마우스 버튼이 눌려있다면
	if (dragApproved)
	{
		//아바타의 좌표이동
		dragItem.style.pixelLeft=tempx+event.clientX-iex;
		dragItem.style.pixelTop=tempy+event.clientY-iey;
		return false;
	}
}

//드래그를 시작
function InitializeDrag(objName)
{
	dragItem = document.getElementById(objName);
	iex=event.clientX;
	iey=event.clientY;
	tempx=dragItem.style.pixelLeft;
	tempy=dragItem.style.pixelTop;
	dragApproved=true;
	document.onmousemove=drag_dropie;
}

//onmouseup 이벤트에서 드레그 중지
if (document.all)
{
	document.onmouseup=new Function(""dragApproved=false"");
}

//-->
</SCRIPT>
		";
		private void Page_Load(object sender, System.EventArgs e)
		{
			// 이 페이지에 사용자 코드를 배치하여 페이지를 초기화합니다.
			AvatarDB avDB=new AvatarDB();
			if (_userId!=string.Empty)
			{
				SqlDataReader reader=avDB.GetUserAvater(_userId);
				// Stays true only when the user query returns no rows, which triggers the default
				// avatar below.
				bool bNotSelectedAvatar=true;
				while(reader.Read())
				{   //레이어 편성
					string layerContent="<DIV STYLE='position:absolute; left:0; top:0; z-index:"+reader["LayerNum"].ToString()+"'><img id=layerimgl1 src='"+reader["ImageName"].ToString()+"' border=0 align=absmiddle></DIV>";
					plachdrDiv.Controls.Add(new LiteralControl(layerContent));
					bNotSelectedAvatar=false;
				}
				// Each reader is closed before the variable is reused for the next query.
				reader.Close();

				//기본아바타 표시
				if (bNotSelectedAvatar==true)
				{
					reader=avDB.GetDefaultAvatar();
					while(reader.Read())
					{   //레이어 편성
						string layerContent="<DIV STYLE='position:absolute; left:0; top:0; z-index:"+reader["LayerNum"].ToString()+"'><img id=layerimgl1 src='"+reader["ImageName"].ToString()+"' border=0 align=absmiddle></DIV>";
						plachdrDiv.Controls.Add(new LiteralControl(layerContent));
					}
					reader.Close();
				}

				//표현 표시
				if (_expression!=0)
				{
					reader=avDB.GetAvatarExpressionItem(_expression);
					// Only the first row of the expression query is used.
					if (reader.Read())
					{
						string layerContent="<DIV STYLE='position:absolute; left:0; top:0; z-index:"+reader["LayerNum"].ToString()+"'><img id=layerimgl1 src='"+reader["ImageName"].ToString()+"' border=0 align=absmiddle></DIV>";
						plachdrDiv.Controls.Add(new LiteralControl(layerContent));
					}
					reader.Close();
				}
			
				if(Dragable)
				{
					// The fixed key registers the script once per page even with several draggable
					// avatars.
					Page.RegisterClientScriptBlock("_scriptDragAvatar",scriptDragAvatar);
					// ClientID is the id the div renders with, so InitializeDrag can find it by
					// document.getElementById.
					tableOuter.Attributes["onmousedown"]="InitializeDrag('"+divBox.ClientID+"')";
				}	
			}
		}

		#region Web Form Designer에서 생성한 코드
		/// <summary>
		/// Load is wired in InitializeComponent before base.OnInit runs.
		/// </summary>
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//

			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다. 이 메서드의 내용을
		/// 코드 편집기로 수정하지 마시기 바랍니다.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
