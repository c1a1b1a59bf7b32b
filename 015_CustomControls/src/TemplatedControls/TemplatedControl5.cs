using System.Collections;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace CustomControls.TemplatedControls
{
	[ParseChildren(true)]
	public class TemplatedControl5 : WebControl, INamingContainer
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

		#region CreateChildControls method

		/// <summary>
		/// Rebuilds the items from the stored count when DataBind has not already built them in
		/// this request.
		/// </summary>
		protected override void CreateChildControls()
		{
			Controls.Clear();

			if (ItemCount != 0)
				CreateControlHierarchy(false);
		}//end protected override void CreateChildControls()

		#endregion CreateChildControls method

		#region DataBind method

		public override void DataBind() 
		{
			Controls.Clear();

			if (dataSource != null)
			{
				// Drops the saved state of the earlier items so it is not loaded into the freshly
				// bound ones.
				if (HasChildViewState)
					ClearChildViewState();

				CreateControlHierarchy(true);
				// Keeps EnsureChildControls from replacing the bound items with rebuilt ones.
				ChildControlsCreated = true;
			}

			// this Control no longer contains embedded controls, so call the base DataBind method.
			base.DataBind();

		}//end public void DataBind()

		#endregion DataBind method


		#region CreateControlHierarchy method

		/// <summary>
		/// When true, enumerates the bound source and stores its count. When false, enumerates
		/// DummyDataSource, so ItemCount 3 rebuilds three items, each with a null DataItem.
		/// </summary>
		private void CreateControlHierarchy(bool useDataSource)
		{
			IEnumerable enumerable = null;

			if (useDataSource)
			{
				// All we need here is an enumerator over the embedded components in this case.
				// This enumerator will only be used when data binding is specified, perhaps by inheriting controls
				// This control does not support an embedded datasource
				enumerable = dataSource;
			}
			else
			{
				// The control is being restored from ViewState. We just need
				// to re-create the child controls, so we use a dummy data source.
				// In addition, the data store can be saved/restored from
				// ViewState because it will be overwritten (cleared) each
				// postback and re-created either by this method by 
				// rebinding, or by restoring the data by ViewState.
				enumerable = new DummyDataSource(ItemCount);
			}

			if (enumerable != null)
			{
				int count = 0;

				foreach (object dataItem in enumerable)
				{
					TemplateItem item = new TemplateItem(dataItem);

					// The template choice will alternate between the main and alternative template
					// This is just an example. You could embed other templates and properties to be
					// applied to each item.

					// The count will tell us whether to use the item or alternating template.
					if(count % 2 == 0 || alternatingTemplate == null)
						ItemTemplate.InstantiateIn (item);
					else
						alternatingTemplate.InstantiateIn (item);

					Controls.Add (item);
					count++;
				}

				// Only a real bind updates ItemCount. A rebuild keeps the stored value.
				if (useDataSource)
				{
					// Save the number of items contained for use in round trips.
					// that don't involve databinding.
					ItemCount = count;
				}
			}
		}//end private void CreateControlHierarchy(bool useDataSource)

		#endregion CreateControlHierarchy method


		#region Class for dummy item number display

		/// <summary>
		/// Steps itemCount times and yields null each time, because only the number of steps
		/// matters.
		/// </summary>
		internal class DummyDataSource : IEnumerable
		{
			private int itemCount;

			public DummyDataSource(int itemCount)
			{
				this.itemCount = itemCount;
			}

			public IEnumerator GetEnumerator()
			{
				return new DummyDataSourceEnumerator(itemCount);
			}

			private class DummyDataSourceEnumerator : IEnumerator
			{
				private int count;
				private int index;

				public DummyDataSourceEnumerator(int count)
				{
					this.count = count;
					// Starting at -1 makes the first MoveNext land on 0. A count of 0 yields
					// nothing.
					this.index = -1;
				}

				public object Current
				{
					get { return null; /* not used in this example */ }
				}

				public bool MoveNext()
				{
					index++;
					return (index < count);
				}

				public void Reset()
				{
					index = -1;
				}
			}
		}

		#endregion Class for dummy item number display

		#region Fields
		private ITemplate itemTemplate = null;
		private ITemplate alternatingTemplate = null;
		private IEnumerable dataSource = null;

		#endregion Fields

	}
}
