/*
 * Builds template items from DataSource on DataBind and records their count in ViewState. On a
 * postback without rebinding, CreateChildControls rebuilds the same number of containers with null
 * data items, which lets their child controls reload their own state.
 */
using System.Collections;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace CustomControls.TemplatedControls
{
	[ParseChildren(true)]
	public class TemplatedControl4 : WebControl, INamingContainer
	{
		public class TemplateItem : Control, INamingContainer
		{
			private object dataItem;

			public TemplateItem (object datItm)
			{
				dataItem = datItm;
			}

			public object DataItem
			{
				get { return dataItem; }
				set { dataItem = value; }
			}
		}

		public IEnumerable DataSource
		{
			get { return dataSource; }
			set { dataSource = value; }
		}

		[TemplateContainer(typeof(TemplateItem))]
		public ITemplate ItemTemplate
		{
			get { return itemTemplate; }
			set { itemTemplate = value; }
		}

		[TemplateContainer(typeof(TemplateItem))]
		public ITemplate AlternatingTemplate
		{
			get { return alternatingTemplate; }
			set { alternatingTemplate = value; }
		}

		/// <summary>
		/// Defaults to 0 when nothing has been bound, which makes CreateChildControls create
		/// nothing.
		/// </summary>
		private int ItemCount
		{
			get
			{
				object value = ViewState["itemCount"];
				
				if (value == null)
					return 0;
				else
					return (int) value;
			}
			set { ViewState["itemCount"] = value; }
		}


		protected override void CreateChildControls()
		{
			Controls.Clear();

			// Example: after three items were bound, a postback recreates items 0 and 2 from
			// ItemTemplate and item 1 from AlternatingTemplate if one is set.
			if (ItemCount != 0)
			{
				for (int i = 0; i < ItemCount; i++)
				{
					TemplateItem item = new TemplateItem(null);

					if (i % 2 == 0 || alternatingTemplate == null)
						ItemTemplate.InstantiateIn (item);
					else
						alternatingTemplate.InstantiateIn (item);

					Controls.Add(item);
				}
			}
		}//end protected override void CreateChildControls()


		/// <summary>
		/// A null DataSource leaves the control empty and ItemCount unchanged.
		/// </summary>
		public override void DataBind() 
		{
			Controls.Clear();
			
			if(dataSource != null)
			{
				int count = 0;

				foreach (object dataItem in dataSource)
				{
					TemplateItem item = new TemplateItem(dataItem);

					// The count will tell us whether to use the item or alternating template.
					if(count % 2 == 0 || alternatingTemplate == null)
						ItemTemplate.InstantiateIn (item);
					else
						alternatingTemplate.InstantiateIn (item);

					Controls.Add (item);

					count++;
				}

				// Marking children as created stops EnsureChildControls from calling
				// CreateChildControls later and clearing the bound items.
				ChildControlsCreated = true;
				// This stored count is what CreateChildControls reads on the next postback.
				ItemCount = count;
			}

			// this Control no longer contains embedded controls, so call the base DataBind method.
			base.DataBind();
		}


		#region Fields
		private ITemplate itemTemplate = null;
		private ITemplate alternatingTemplate = null;
		private IEnumerable dataSource = null;

		#endregion Fields
	}
}
