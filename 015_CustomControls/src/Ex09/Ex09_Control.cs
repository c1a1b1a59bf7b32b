/*
 * An add/subtract calculator built from child controls: CreateChildControls adds them in a fixed
 * order, and the handlers and Result read them back by position. Controls[1] and [3] are the two
 * drop-down lists, and Controls[5] is the literal holding the result. On postback a button's Click
 * handler computes the sum or difference of the two selected indexes, stores it in that literal
 * and raises AddCalculated or SubCalculated. INamingContainer gives the children unique names so
 * their posted values and clicks come back to them.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Ex09 {
	public class Ex09_Control : Control, INamingContainer {
		public event EventHandler AddCalculated;
		public event EventHandler SubCalculated;

		public int Result {
			get {
				// Builds the children first so that Controls[5] exists even if Result is read
				// before rendering.
				EnsureChildControls();
				string text = ((LiteralControl)Controls[5]).Text;
				// Parses the literal's text, which is "0" until a calculation has run.
				return int.Parse(text);
			}
			set {
				EnsureChildControls();
				((LiteralControl)Controls[5]).Text = value.ToString();
			}
		}

		protected override void CreateChildControls() {
			// LiteralControl - 간단한 HTML 태그나 문자열 표시에 사용
			Controls.Add(new LiteralControl("<h3>더하기/빼기 컨트롤</h3>"));

			// 첫 번째 드롭다운 하기
			DropDownList dropDown = new DropDownList();
			int i;
			// Items are "0" through "19", so each item's SelectedIndex equals the number it shows.
			for(i = 0; i < 20; i++)
				dropDown.Items.Add(i.ToString());
			dropDown.SelectedIndex = 0;
			Controls.Add(dropDown);

			// 덧셈/뺄셈 기호 표시
			Controls.Add(new LiteralControl(" + | - "));

			// 두 번째 드롭다운 하기
			DropDownList dropDown2 = new DropDownList();
			for(int j = 0; j < 20; j++) dropDown2.Items.Add(j.ToString());
			dropDown2.SelectedIndex = 0;
			Controls.Add(dropDown2);

			// "=" 기호 표시
			Controls.Add(new LiteralControl(" = "));

			// 계산 출력 결과 표시
			Controls.Add(new LiteralControl("0"));

			// 두 줄 띄우기
			Controls.Add(new LiteralControl("<br><br>"));

			// 더하기 버튼 하기
			Button btn = new Button();
			btn.Text = "더하기";
			btn.Click += new EventHandler(btnAdd_Click);
			Controls.Add(btn);

			// 빼기 버튼 하기
			Button btn2 = new Button();
			btn2.Text = "빼기";
			btn2.Click += new EventHandler(btnSub_Click);
			Controls.Add(btn2);
		}

		private void btnAdd_Click(object sender, EventArgs e) {
			DropDownList ddl1 = (DropDownList) Controls[1];
			DropDownList ddl2 = (DropDownList) Controls[3];
			
            // The selected indexes stand for the numbers shown, e.g. 7 and 5 give 12.
            Result = ddl1.SelectedIndex + ddl2.SelectedIndex;

			if(AddCalculated != null)
				AddCalculated(this, EventArgs.Empty);
		}

		private void btnSub_Click(object sender, EventArgs e) {
			DropDownList ddl1 = (DropDownList) Controls[1];
			DropDownList ddl2 = (DropDownList) Controls[3];
			
			// The result can be negative, e.g. 3 minus 8 gives -5.
			Result = ddl1.SelectedIndex - ddl2.SelectedIndex;

            if(SubCalculated != null)
				SubCalculated(this, EventArgs.Empty);
		}
	}
}
