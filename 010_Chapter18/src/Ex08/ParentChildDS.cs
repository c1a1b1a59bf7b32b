namespace Chapter18.Ex08
{
	using System;
	using System.Data;

	/// <summary>
	/// Typed DataSet of tbADO_TUT_3_PARENT ("Parent") and tbADO_TUT_3_CHILD ("Child"), with the relation
	/// Parent.id -> Child.parentId that GetChildRows follows.
	/// </summary>
	public class ParentChildDS : DataSet
	{
		private ParentDataTable tableParent;
		private ChildDataTable tableChild;

		public ParentChildDS()
		{
			tableParent = new ParentDataTable();
			this.Tables.Add(tableParent);
			tableChild = new ChildDataTable();
			this.Tables.Add(tableChild);
			this.Relations.Add("ParentChild", tableParent.Columns["id"], tableChild.Columns["parentId"]);
		}

		public ParentDataTable Parent
		{
			get { return tableParent; }
		}

		public ChildDataTable Child
		{
			get { return tableChild; }
		}

		/// <summary>
		/// The identity key column every table starts with.
		/// </summary>
		private static DataColumn AddIdColumn(DataTable table)
		{
			DataColumn column = table.Columns.Add("id", typeof(int));
			column.AutoIncrement = true;
			column.ReadOnly = true;
			table.PrimaryKey = new DataColumn[] {column};
			return column;
		}

		public class ParentDataTable : DataTable
		{
			public ParentDataTable() : base("Parent")
			{
				AddIdColumn(this);
				this.Columns.Add("stringValue", typeof(string)).MaxLength = 50;
				this.Columns.Add("dateTimeValue", typeof(DateTime));
			}

			public ParentRow FindByid(int id)
			{
				return (ParentRow)this.Rows.Find(new object[] {id});
			}

			protected override Type GetRowType()
			{
				return typeof(ParentRow);
			}

			protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
			{
				return new ParentRow(builder);
			}
		}

		public class ChildDataTable : DataTable
		{
			public ChildDataTable() : base("Child")
			{
				AddIdColumn(this);
				this.Columns.Add("parentId", typeof(int)).AllowDBNull = false;
				this.Columns.Add("stringValue", typeof(string)).MaxLength = 50;
			}

			public ChildRow FindByid(int id)
			{
				return (ChildRow)this.Rows.Find(new object[] {id});
			}

			public ChildRow NewChildRow()
			{
				return (ChildRow)this.NewRow();
			}

			public void AddChildRow(ChildRow row)
			{
				this.Rows.Add(row);
			}

			protected override Type GetRowType()
			{
				return typeof(ChildRow);
			}

			protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
			{
				return new ChildRow(builder);
			}
		}

		public class ParentRow : DataRow
		{
			internal ParentRow(DataRowBuilder builder) : base(builder)
			{
			}

			public ChildRow[] GetChildRows()
			{
				return (ChildRow[])this.GetChildRows(this.Table.ChildRelations["ParentChild"]);
			}
		}

		public class ChildRow : DataRow
		{
			internal ChildRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int parentId
			{
				get { return (int)this["parentId"]; }
				set { this["parentId"] = value; }
			}

			public string stringValue
			{
				get { return (string)this["stringValue"]; }
				set { this["stringValue"] = value; }
			}
		}
	}
}
