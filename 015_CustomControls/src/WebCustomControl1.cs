using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel;

// 특성 : 컨트롤에 정보를 부가하는 메커니즘
// - 성격 : 실행된 코드가 아닌 정보
// - 특성으로 정의된 생성자와 속성이 필요에 따라 사용됨
namespace CustomControls
{
	[ // 디자인 시간에 툴 상자(ToolBox)에 넣기 위한 특성
	ToolboxData("<{0}:WebCustomControl1 runat=server></{0}:WebCustomControl1>"),

	// 속성 윈도우에서 디폴트 속성 설정하기 위한 특성
	DefaultProperty("Text") 
	]

	public class WebCustomControl1 : System.Web.UI.WebControls.WebControl
	{
		private string text;

		[Bindable(true), 
		Category("Appearance"), 
		DefaultValue("")
		]
		public string Text
		{
			get
			{
				return text;
			}
			set
			{
				text = value;
			}
		}

		protected override void Render(HtmlTextWriter output)
		{
			// Text is written as-is with no HTML encoding and no surrounding tag, and is kept only
			// in a field, not view state, so it is not kept across postbacks.
			output.Write(Text);
		}
	}
}
