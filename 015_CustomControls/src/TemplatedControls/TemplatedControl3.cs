/*
 * Builds one container per DataSource item during data binding and fills each from ItemTemplate or
 * AlternatingTemplate. The items exist only in a request where DataBind runs, because nothing is
 * saved to rebuild them.
 */
using System;
using System.Collections;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace CustomControls.TemplatedControls
{
	[ParseChildren(true)]
	public class TemplatedControl3 : Control, INamingContainer
	{
		/// <summary>
		/// It is a naming container, so repeated template controls get distinct IDs, and
		/// TemplateContainer lets template expressions read DataItem from it as Container.
		/// </summary>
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
		/// Control.DataBind calls this method and then binds the child controls, so items added
		/// here have their binding expressions evaluated against their own DataItem.
		/// </summary>
		protected override void OnDataBinding(EventArgs e)
		{
			base.OnDataBinding(e);

			Controls.Clear();

			if(dataSource != null)
			{
				int count = 0;

				foreach (object dataItem in dataSource)
				{
					// Items 0, 1 and 2 get ItemTemplate, AlternatingTemplate and ItemTemplate, or
					// all ItemTemplate when no alternate is set.
					TemplateItem item = new TemplateItem(dataItem);

					// The count will tell us whether to use the item or alternating template.
					if(count % 2 == 0 || alternatingTemplate == null)
						ItemTemplate.InstantiateIn( item );
					else
						alternatingTemplate.InstantiateIn( item );

					Controls.Add( item );

					count++;
				}
			}
		}

		#region Fields
		private ITemplate itemTemplate = null;
		private ITemplate alternatingTemplate = null;
		private IEnumerable dataSource = null;

		#endregion Fields
	}
}
