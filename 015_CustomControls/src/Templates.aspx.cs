using System;
using System.Collections;
using System.Web.UI.WebControls;
using CustomControls.TemplatedControls;

namespace CustomControls
{
	/// <summary>
	/// Places each templated control once; TemplatedControl3 to 6 are bound to one list on the first
	/// request, and the events of TemplatedControl6 are listed in Events.
	/// </summary>
	public class Templates : System.Web.UI.Page
	{
		protected Label Events;
		protected TemplatedControl3 TemplatedControl3;
		protected TemplatedControl4 TemplatedControl4;
		protected TemplatedControl5 TemplatedControl5;
		protected TemplatedControl6 TemplatedControl6;

		protected void Page_Load(object sender, EventArgs e)
		{
			if(!IsPostBack)
			{
				ArrayList list = new ArrayList();
				list.Add("사과");
				list.Add("배");
				list.Add("포도");

				TemplatedControl3.DataSource = list;
				TemplatedControl4.DataSource = list;
				TemplatedControl5.DataSource = list;
				TemplatedControl6.DataSource = list;
				DataBind();
			}
		}

		protected void TemplatedControl6_ItemCreated(object sender, TemplatedControlItemEventArgs e)
		{
			Events.Text += "ItemCreated : " + e.Item.ItemIndex + " " + e.Item.ItemType + "<br>";
		}

		protected void TemplatedControl6_ItemDataBound(object sender, TemplatedControlItemEventArgs e)
		{
			Events.Text += "ItemDataBound : " + e.Item.ItemIndex + " " + e.Item.DataItem + "<br>";
		}

		protected void TemplatedControl6_ItemCommand(object source, TemplatedControlCommandEventArgs e)
		{
			Events.Text += "ItemCommand : " + e.Item.ItemIndex + " " + e.CommandName + "<br>";
		}

		protected void TemplatedControl6_SelectedIndexChanged(object sender, EventArgs e)
		{
			Events.Text += "SelectedIndexChanged : " + TemplatedControl6.SelectedIndex + "<br>";
		}
	}
}
