using System;
using System.Collections;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace CustomControls.TemplatedControls
{
	[ParseChildren(true)]
	public class TemplatedControl6 : WebControl, INamingContainer
	{	
		public IEnumerable DataSource
		{
			get { return dataSource; }
			set { dataSource = value; }
		}

		[TemplateContainer(typeof(TemplatedControlItem))]
		public ITemplate ItemTemplate
		{
			get { return itemTemplate; }
			set { itemTemplate = value; }
		}

		[TemplateContainer(typeof(TemplatedControlItem))]
		public ITemplate AlternatingTemplate
		{
			get { return alternatingTemplate; }
			set { alternatingTemplate = value; }
		}
		
		/// <summary>
		/// -1 means no selection and is returned until a value is stored. Values below -1 are
		/// rejected.
		/// </summary>
		public virtual int SelectedIndex
		{
			get
			{
				object o = ViewState["SelectedIndex"];

				if (o != null)
					return (int) o;

				return -1;
			}

			set
			{
				if (value < -1)
					throw new ArgumentOutOfRangeException();

				ViewState["SelectedIndex"] = value;
			}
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

		/// <summary>
		/// Receives commands bubbled up from TemplatedControlItem. Every wrapped command raises
		/// ItemCommand. Select also sets SelectedIndex to the item's index and raises
		/// SelectedIndexChanged. Returning true stops further bubbling.
		/// </summary>
		protected override bool OnBubbleEvent( object source, EventArgs e )
		{
			if (e is TemplatedControlCommandEventArgs)
			{
				TemplatedControlCommandEventArgs dce = (TemplatedControlCommandEventArgs) e;
				OnItemCommand(dce);

				// The comparison ignores case, so "select" and "SELECT" also count.
				if (string.Compare(dce.CommandName, "Select", true) == 0)
				{
					SelectedIndex = dce.Item.ItemIndex;
					OnSelectedIndexChanged(EventArgs.Empty);
				}

				return true;
			}
			return false;
		}

		/// <summary>
		/// Handlers live in the Events list under a static key, so storage is used only for events
		/// that have subscribers.
		/// </summary>
		protected virtual void OnItemCommand(TemplatedControlCommandEventArgs e)
		{
			TemplatedControlCommandEventHandler handler = (TemplatedControlCommandEventHandler)
				Events[EventItemCommand];
			if (handler != null)
				handler(this, e);
		}

		protected virtual void OnItemCreated(TemplatedControlItemEventArgs e)
		{
			TemplatedControlItemEventHandler handler = (TemplatedControlItemEventHandler)
				Events[EventItemCreated];
			if (handler != null)
				handler(this, e);
		}

		protected virtual void OnItemDataBound(TemplatedControlItemEventArgs e)
		{
			TemplatedControlItemEventHandler handler = (TemplatedControlItemEventHandler)
				Events[EventItemDataBound];
			if (handler != null)
				handler(this, e);
		}

		protected virtual void OnSelectedIndexChanged(EventArgs e)
		{ 
			EventHandler handler = (EventHandler)Events[EventSelectedIndexChanged];
			
			if (handler != null)
				handler(this, e);
		}

		public event TemplatedControlCommandEventHandler ItemCommand
		{
			add { Events.AddHandler(EventItemCommand, value); }
			remove { Events.RemoveHandler(EventItemCommand, value); }
		}

		public event TemplatedControlItemEventHandler ItemCreated
		{
			add { Events.AddHandler(EventItemCreated, value); }
			remove { Events.RemoveHandler(EventItemCreated, value); }
		}

		[Category("Behavior")]
		[Description("Raised when an item is data-bound.")]
		public event TemplatedControlItemEventHandler ItemDataBound
		{
			add { Events.AddHandler(EventItemDataBound, value); }
			remove { Events.RemoveHandler(EventItemDataBound, value); }
		}

		public event EventHandler SelectedIndexChanged
		{
			add { Events.AddHandler(EventSelectedIndexChanged, value); }
			remove { Events.RemoveHandler(EventSelectedIndexChanged, value); }
		}

		/// <summary>
		/// Each event is told apart by the identity of its key object, not by its value.
		/// </summary>
		static readonly object EventSelectedIndexChanged = new object();
		static readonly object EventItemCreated = new object();
		static readonly object EventItemDataBound = new object();
		static readonly object EventItemCommand = new object();

		/// <summary>
		/// On a postback without a rebind, this rebuilds ItemCount items so their controls can
		/// reload ViewState and raise commands.
		/// </summary>
		protected override void CreateChildControls()
		{
			Controls.Clear();

			if (ItemCount != 0)
				CreateControlHierarchy(false);
		}


		public override void DataBind() 
		{
			base.DataBind();  //this call ensures any data bound literals get swapped in before we build to controls.

			Controls.Clear();
			
			if(dataSource != null)
			{
				// Drops the saved state of the earlier items so it is not loaded into the freshly
				// bound ones.
				if (HasChildViewState)
					ClearChildViewState();

				CreateControlHierarchy(true);
				// Keeps EnsureChildControls from replacing the bound items with rebuilt ones.
				ChildControlsCreated = true;
			}
		}


		/// <summary>
		/// When true, binds each item and stores the count. When false, rebuilds ItemCount items
		/// from DummyDataSource with a null DataItem.
		/// </summary>
		private void CreateControlHierarchy(bool useDataSource)
		{
			IEnumerable enumerable = null;

			if (useDataSource)
			{
				enumerable = dataSource;
			}
			else
			{
				//The control is being restored from ViewState. We just need
				//to re-create the child controls, so we use a dummy data source.
				//In addition, the data store can be saved/restored from
				//ViewState because it will be overwritten (cleared) each
				//postback and re-created either by this method by 
				//rebinding, or by restoring the data by ViewState.
				enumerable = new DummyDataSource(ItemCount);
			}

			if (enumerable != null)
			{
				int count = 0;

				foreach (object dataItem in enumerable)
				{
					// The template choice will alternate between the main and alternative template
					// This is just an example. You could embed other templates and properties to be
					// applied to each item.

					// The count will tell us whether to use the item or alternating template.
					ListItemType itemType;
					ITemplate template;

					// With both templates set, count 0, 1, 2 gives Item, AlternatingItem, Item.
					// Without AlternatingTemplate every row is Item and uses itemTemplate, which
					// must therefore be set.
					if(count % 2 == 0 || alternatingTemplate == null)
					{
						// Even row
						itemType = ListItemType.Item;
						template = itemTemplate;
					}
					else
					{
						// Odd row, not that there is an odd row if the
						// alternatingTemplate hasn't been declared for an even row design
						itemType = ListItemType.AlternatingItem;
						template = alternatingTemplate;
					}
					
					// Create the item passing to it: itemIndex (count), itemType (ListItemType), and dataItem (DataItem)
					TemplatedControlItem item = new TemplatedControlItem(count, itemType, dataItem);

					// Create the event object
					TemplatedControlItemEventArgs e = new TemplatedControlItemEventArgs(item);					

					// Raise the base ItemCreated event
					OnItemCreated(e);
					
					// Create the controls for this item template
					template.InstantiateIn (item);
					
					// Base DataBind call so that any data-binding expressions in the item
					// template are appropriately executed
					if (useDataSource)
					{
						// This runs only on a real bind, so ItemDataBound never fires when items
						// are rebuilt from ViewState. ItemCreated fires in both cases, before the
						// template's controls exist.
						item.DataBind();
									
						// Raise the ItemDataBound event
						OnItemDataBound(e);
					}
			
					// Add item to the controls collection						
					Controls.Add(item);
					
					count++;
				}

				if (useDataSource)
				{
					// Save the number of items contained for use in round trips.
					// that don't involve databinding.
					ItemCount = count;
				}
			}
		}


		/// <summary>
		/// Yields ItemCount nulls so the items are rebuilt with a null DataItem.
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

		#region Fields
		private ITemplate itemTemplate = null;
		private ITemplate alternatingTemplate = null;
		private IEnumerable dataSource = null;

		#endregion Fields
	}
    
	/// <summary>
	/// Container for one row. ItemIndex is the row position and becomes SelectedIndex on Select.
	/// INamingContainer keeps the IDs inside each item unique.
	/// </summary>
	public class TemplatedControlItem : Control, INamingContainer
	{
		private int itemIndex;
		private ListItemType itemType;
		private object dataItem;

		public TemplatedControlItem(int itemIndex, ListItemType itemType, object dataItem)
		{
			this.itemIndex = itemIndex;
			this.itemType = itemType;
			this.dataItem = dataItem;
		}
		public virtual object DataItem
		{
			get { return dataItem; }
			set { dataItem = value; }
		}

		public virtual int ItemIndex
		{
			get { return itemIndex; }
		}

		public virtual ListItemType ItemType
		{
			get { return itemType; }
		}

		/// <summary>
		/// Wraps any CommandEventArgs from a control in the template together with this item and
		/// its source, then bubbles the wrapper to the parent. Returning true stops the original
		/// args from bubbling further.
		/// </summary>
		protected override bool OnBubbleEvent( object source, EventArgs e)
		{
			if (e is CommandEventArgs)
			{
				TemplatedControlCommandEventArgs dce = new TemplatedControlCommandEventArgs( this, source, (CommandEventArgs)e );
				RaiseBubbleEvent( this, dce );
				return true;
			}
			return false;
		}
	}
 
	/// <summary>
	/// The base copy constructor keeps the original command name and argument. This class adds the
	/// item and the control that raised the command.
	/// </summary>
	public sealed class TemplatedControlCommandEventArgs : CommandEventArgs
	{
		TemplatedControlItem item;
		object commandSource;

		public TemplatedControlCommandEventArgs (TemplatedControlItem item, object commandSource, CommandEventArgs originalArgs) : base(originalArgs)
		{
			this.item = item;
			this.commandSource = commandSource;
		}

		public TemplatedControlItem Item
		{
			get { return item; }
		}

		public object CommandSource
		{
			get { return commandSource; }
		}
	}
	public sealed class TemplatedControlItemEventArgs : EventArgs
	{
		TemplatedControlItem item;

		public TemplatedControlItemEventArgs (TemplatedControlItem item)
		{
			this.item = item;
		}

		public TemplatedControlItem Item
		{
			get { return item; }
		}
	}

}
