using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Chapter20.Ex12 {
	/// <summary>
	/// The template Chap19_Ex12 builds in code: a header names the first fieldCount fields
	/// (author, price, page, publishDate); an item holds one Literal colValue0 … colValue{fieldCount-1}
	/// for each, which the page's ItemDataBound handler fills.
	/// </summary>
	public class DataGridTemplate : ITemplate {
		private static readonly string[] headerText=new string[]{"저자", "가격", "쪽수", "출판일"};
		private ListItemType itemType;
		private int fieldCount;

		public DataGridTemplate(ListItemType itemType, string fieldCount) {
			this.itemType=itemType;
			this.fieldCount=int.Parse(fieldCount);
		}
		public void InstantiateIn(Control container) {
			for (int i=0; i<fieldCount; i++) {
				if (i>0)
					container.Controls.Add(new LiteralControl(" | "));
				if (itemType==ListItemType.Header) {
					container.Controls.Add(new LiteralControl(headerText[i]));
				}
				else {
					Literal colValue=new Literal();
					colValue.ID="colValue"+i;
					container.Controls.Add(colValue);
				}
			}
		}
	}
}
