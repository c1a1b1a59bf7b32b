using System;
using System.Web.UI.WebControls;

namespace CustomControls
{
	/// <summary>
	/// Places each control of the library once; the events they raise are listed in Events.
	/// </summary>
	public class Default : System.Web.UI.Page
	{
		protected Label Events;
		protected CustomControls.Ex09.Ex09_Control Ex09;
		protected CustomControls.Ex11.Ex11_Control Ex11;
		protected CustomControls.Ex12.Ex12_Control Ex12;
		protected CustomControls.Ex14.Ex14_Control Ex14;

		protected void Ex09_AddCalculated(object sender, EventArgs e)
		{
			Events.Text += "Ex09 AddCalculated : " + Ex09.Result + "<br>";
		}

		protected void Ex09_SubCalculated(object sender, EventArgs e)
		{
			Events.Text += "Ex09 SubCalculated : " + Ex09.Result + "<br>";
		}

		protected void Ex10_ItemCommand(object source, CustomControls.Ex10.Ex10EventArgs e)
		{
			Events.Text += "Ex10 ItemCommand : " + e.Item.ChildName + " " + e.CommandName + " " + e.CommandArgument + "<br>";
		}

		protected void Ex10_IndexChanged(object source, CustomControls.Ex10.Ex10EventArgs e)
		{
			Events.Text += "Ex10 IndexChanged : " + e.Item.ChildName + " " + ((DropDownList)e.CommandSource).SelectedValue + "<br>";
		}

		protected void Ex11_TextChanged(object sender, EventArgs e)
		{
			Events.Text += "Ex11 TextChanged : " + Ex11.Text + "<br>";
		}

		protected void Ex12_TextChanged(object sender, EventArgs e)
		{
			Events.Text += "Ex12 TextChanged : " + Ex12.Text + "<br>";
		}

		protected void Ex12_IndexChanged(object sender, EventArgs e)
		{
			Events.Text += "Ex12 IndexChanged : " + Ex12.SelectedIndex + "<br>";
		}

		protected void Ex13_Click(object sender, EventArgs e)
		{
			Events.Text += "Ex13 Click<br>";
		}

		protected void Ex14_AddCalculated(object sender, EventArgs e)
		{
			Events.Text += "Ex14 AddCalculated : " + Ex14.Result + "<br>";
		}

		protected void Ex14_SubCalculated(object sender, EventArgs e)
		{
			Events.Text += "Ex14 SubCalculated : " + Ex14.Result + "<br>";
		}
	}
}
