/*
 * Demonstrates event bubbling through two levels of naming containers. Ex10_Control holds two
 * Ex10_Control_Child instances, each with five buttons and five auto-posting drop-downs. A
 * button's command event bubbles to its child, which wraps it in Ex10EventArgs recording itself
 * and the source and bubbles it on. A drop-down change is turned by the child into an
 * "IndexChanged" command that follows the same route. The parent then raises IndexChanged or
 * ItemCommand.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Ex10 {
	public class Ex10_Control : Control, INamingContainer {
		public event Ex10EventHandler ItemCommand;
		public event Ex10EventHandler IndexChanged;

		protected override void CreateChildControls() {
			Controls.Add(new LiteralControl("<h3>FirstChild Control</h3>"));
			Ex10_Control_Child child1 = new Ex10_Control_Child("FirstChild", 5);
			Controls.Add(child1);

			Controls.Add(new LiteralControl("<br><br>"));

			Controls.Add(new LiteralControl("<h3>SecondChild Control</h3>"));
			Ex10_Control_Child child2 = new Ex10_Control_Child("SecondChild", 5);
			Controls.Add(child2);
		}

		protected override bool OnBubbleEvent(object source, EventArgs args) {
			Ex10EventArgs e = args as Ex10EventArgs;

			// Only Ex10EventArgs is handled here; any other bubbled event returns false and keeps
			// going up.
			if(e != null) {
				// Any other command name, such as "CommandOfFirstChild", goes to ItemCommand.
				if(e.CommandName == "IndexChanged") {
					if(IndexChanged != null)
						IndexChanged(this, e);
				}
				else if(ItemCommand != null)
					ItemCommand(this, e);

				// Returning true stops the bubble here, whether or not a handler was attached.
				return true;
			}

			return false;
		}
	}

	public class Ex10_Control_Child : Control, INamingContainer {
		private int count;
		private string childName;

		public string ChildName {
			get { return childName; }
		}

		public Ex10_Control_Child(string childName, int count) {
			this.count = count;
			this.childName = childName;
		}

		protected override void CreateChildControls() {
			// With count 5, creates buttons "FirstChild 1" through "FirstChild 5" with arguments
			// "1th" to "5th", each followed by its drop-down.
			for(int i = 1; i <= count; i++) {
				// 버튼 생성
				Button b = new Button();
				b.Text = childName + " " + i;
				b.CommandName = "CommandOf" + childName;
				b.CommandArgument = i + "th";

				Controls.Add(b);

				// DropDownList 생성
				DropDownList d = new DropDownList();
				for (int j = 0; j < 20; j++) d.Items.Add(j.ToString());
				// IDs DDL1 to DDLn only need to be unique inside this child, because the naming
				// container keeps them apart from the other child's.
				d.ID = "DDL" + i;
				d.SelectedIndex = 0;
				d.AutoPostBack = true;
				d.SelectedIndexChanged += new EventHandler(DDL_SelectedIndexChanged);

				Controls.Add(d);
			}
		}

		protected override bool OnBubbleEvent(object source, EventArgs e) {
			// 버블된 이벤트를 전달받은 후 이벤트 데이터를 명확히 하여 다시 버블
			if(e is CommandEventArgs) {
				Ex10EventArgs args = new Ex10EventArgs(this, source, (CommandEventArgs)e);
				RaiseBubbleEvent(this, args);
				return true;
			}
			else
				return false;
		}

		private void DDL_SelectedIndexChanged(object sender, EventArgs e) {
			Ex10EventArgs args = new Ex10EventArgs(this, sender, 
				new CommandEventArgs("IndexChanged", ""));
			// Drop-downs raise no command event, so this handler creates one to send the change
			// along the same bubbling route.
			RaiseBubbleEvent(this, args);
		}
	}

	public sealed class Ex10EventArgs : CommandEventArgs {
		private Ex10_Control_Child item;
		private object commandSource;

		/// <summary>
		/// Passing originalArgs to the base keeps CommandName and CommandArgument, so the parent
		/// can switch on the name.
		/// </summary>
		public Ex10EventArgs(Ex10_Control_Child item, 
			object commandSource, CommandEventArgs originalArgs) : base (originalArgs) {
			this.item = item;
			this.commandSource = commandSource;
		}

		public Ex10_Control_Child Item {
			get { return item; }
		}

		public object CommandSource {
			get { return commandSource; }
		}
	}
}
