/*
 * The same add/subtract calculator as Ex09, but drawn entirely in Render with its state in
 * ViewState instead of child controls. The two selects post under UniqueID and UniqueID + ":sel2",
 * and LoadPostData stores the posted indexes in ViewState. The buttons post back through
 * GetPostBackEventReference with "add" or "sub". RaisePostBackEvent, called by the framework after
 * LoadPostData, computes Result from the stored indexes and raises the matching event. Render then
 * shows the result and reselects the posted options.
 */
using System;
using System.Web.UI;
using System.Collections.Specialized;

namespace CustomControls.Ex14 {
	public class Ex14_Control : Control, IPostBackEventHandler, IPostBackDataHandler {
		public event EventHandler AddCalculated;
		public event EventHandler SubCalculated;

		public int Result {
			get {
                object _result = ViewState["Result"];
                // Reads 0 until a calculation has run.
                return (_result != null) ? (int)_result : 0;
			}
			set {
                ViewState["Result"] = value;
			}
		}

		private int selectedIndex1 {
			get {
				object _selIdx1 = ViewState["selIdx1"];
                // -1 means no value has been posted yet, so Render marks no option as selected.
                return (_selIdx1 != null) ? (int)_selIdx1 : -1;
			}
			set {
                ViewState["selIdx1"] = value;
			}
		}

		private int selectedIndex2 {
			get {
				object _selIdx2 = ViewState["selIdx2"];
                return (_selIdx2 != null) ? (int)_selIdx2 : -1;
			}
			set {
                ViewState["selIdx2"] = value;
			}
		}

		protected override void Render(HtmlTextWriter writer)
		{
			// LiteralControl
			writer.RenderBeginTag(HtmlTextWriterTag.H3);
			writer.Write("더하기/빼기 컨트롤");
			writer.RenderEndTag();
			writer.WriteLine();

			// 첫 번째 DropDownList 만들기
			int selectedIndexNumber = selectedIndex1;
			// Naming the first select with UniqueID makes its value arrive as postDataKey, which
			// routes LoadPostData to this control.
			writer.AddAttribute(HtmlTextWriterAttribute.Name, this.UniqueID);
			writer.RenderBeginTag(HtmlTextWriterTag.Select);
			
			for(int i = 0; i < 20; i++) {
				if(selectedIndexNumber == i)		// 선택된 값 변경하기
					writer.AddAttribute(HtmlTextWriterAttribute.Selected, null);

				writer.AddAttribute(HtmlTextWriterAttribute.Value, i.ToString());
				writer.RenderBeginTag(HtmlTextWriterTag.Option);
				writer.Write(i.ToString());
				writer.RenderEndTag();
				writer.WriteLine();
			}

			writer.RenderEndTag();
			writer.WriteLine();

			// 두 번째 DropDownList 만들기
			writer.WriteLine(" + | - ");

			selectedIndexNumber = selectedIndex2;
			// The second select's key adds ":sel2", matching the lookup in LoadPostData.
			writer.AddAttribute(HtmlTextWriterAttribute.Name, this.UniqueID + ":sel2");
			writer.RenderBeginTag(HtmlTextWriterTag.Select);
			
			for(int i = 0; i < 20; i++) {
				if(selectedIndexNumber == i)		// 선택된 값 변경하기
					writer.AddAttribute(HtmlTextWriterAttribute.Selected, null);

				writer.AddAttribute(HtmlTextWriterAttribute.Value, i.ToString());
				writer.RenderBeginTag(HtmlTextWriterTag.Option);
				writer.Write(i.ToString());
				writer.RenderEndTag();
				writer.WriteLine();
			}

			writer.RenderEndTag();
			writer.WriteLine();

			// 계산 출력 결과 표시
			writer.Write(" = " + this.Result);
			writer.WriteLine("<br><br>");

			// 첫 번째 버튼 만들기
			writer.AddAttribute(HtmlTextWriterAttribute.Onclick, 
				Page.GetPostBackEventReference(this, "add"));
			writer.AddAttribute(HtmlTextWriterAttribute.Type, "button");
			writer.AddAttribute(HtmlTextWriterAttribute.Value, "더하기");
			writer.RenderBeginTag(HtmlTextWriterTag.Input);
			writer.RenderEndTag();
			writer.WriteLine();

			// 두 번째 버튼 만들기
			writer.AddAttribute(HtmlTextWriterAttribute.Onclick, 
				Page.GetPostBackEventReference(this, "sub"));
			writer.AddAttribute(HtmlTextWriterAttribute.Type, "button");
			writer.AddAttribute(HtmlTextWriterAttribute.Value, "빼기");
			writer.RenderBeginTag(HtmlTextWriterTag.Input);
			writer.RenderEndTag();
		}

		public void RaisePostBackEvent(string eventArgument) {
			if(eventArgument == "add") {
				// E.g. stored indexes 7 and 5 give 12 here, while "sub" gives 2.
				this.Result = this.selectedIndex1 + this.selectedIndex2;
				if(AddCalculated != null)
					AddCalculated(this, EventArgs.Empty);
			}
			else if(eventArgument == "sub") {
				this.Result = this.selectedIndex1 - this.selectedIndex2;
				if(SubCalculated != null)
					SubCalculated(this, EventArgs.Empty);
			}
		}

		// 드롭다운 리스트에서 선택된 값을 가져온다.
		public bool LoadPostData(string postDataKey, NameValueCollection postCollection) {
			this.selectedIndex1 = int.Parse(postCollection[postDataKey]);
			this.selectedIndex2 = int.Parse(postCollection[postDataKey +":sel2"]);
			// Returning false means RaisePostDataChangedEvent is not called; the calculation runs
			// in RaisePostBackEvent instead.
			return false;
		}

		public void RaisePostDataChangedEvent() {}
	}
}
