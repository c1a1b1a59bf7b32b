/*
 * Holds a tab's order, name and id. CompareTo orders tabs by TabOrder, so sorting places lower
 * TabOrder values first.
 */
using System;

namespace PelvoRa
{
	/// <summary>
	///		TabItem에 대한 요약 설명입니다.
	/// </summary>
	public class TabItem : IComparable
	{
		private int _tabOrder;
		private string _name;
		private int _id;

		public int TabOrder { get { return _tabOrder; } set { _tabOrder = value; } }
		public string TabName { get { return _name; } set { _name = value; } }
		public int TabId { get { return _id; } set { _id = value; } }

		public int CompareTo(object value)
		{
			// A null compares as smaller, so it sorts ahead of any item.
			if( value == null) return 1;

			// The cast throws InvalidCastException when the value is not a TabItem.
			int compareOrder = ((TabItem)value).TabOrder;

			if(this.TabOrder == compareOrder)
				return 0;
			else if(this.TabOrder < compareOrder)
				return -1;
			else if(this.TabOrder > compareOrder)
				return 1;

			return 0;
		}

	}
}
