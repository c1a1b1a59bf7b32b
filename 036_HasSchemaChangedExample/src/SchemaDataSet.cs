using System.ComponentModel;
using System.Data;

namespace HasSchemaChangedExample
{
	/// <summary>
	/// The DataSet whose protected HasSchemaChanged() the AuthorsDataSet classes call (neither .NET 4.8
	/// nor Mono has it): true once a table, relation, column or constraint has been added or removed
	/// since the DataSet was created.
	/// </summary>
	public class SchemaDataSet : DataSet
	{
		private bool schemaChanged;

		public SchemaDataSet()
		{
			this.Tables.CollectionChanged += new CollectionChangeEventHandler(this.Tables_CollectionChanged);
			this.Relations.CollectionChanged += new CollectionChangeEventHandler(this.Schema_CollectionChanged);
		}

		private void Tables_CollectionChanged(object sender, CollectionChangeEventArgs e)
		{
			schemaChanged = true;
			if (e.Action == CollectionChangeAction.Add)
			{
				DataTable table = (DataTable)e.Element;
				table.Columns.CollectionChanged += new CollectionChangeEventHandler(this.Schema_CollectionChanged);
				table.Constraints.CollectionChanged += new CollectionChangeEventHandler(this.Schema_CollectionChanged);
			}
		}

		private void Schema_CollectionChanged(object sender, CollectionChangeEventArgs e)
		{
			schemaChanged = true;
		}

		protected bool HasSchemaChanged()
		{
			return schemaChanged;
		}
	}
}
