using System.ComponentModel;
using System.Data;

namespace HasSchemaChangedExample
{
	/// <summary>
	/// The DataSet whose protected HasSchemaChanged() the AuthorsDataSet classes call (neither .NET 4.8
	/// nor Mono has it): true once a table has been added or removed since the DataSet was created.
	/// </summary>
	public class SchemaDataSet : DataSet
	{
		private bool schemaChanged;

		public SchemaDataSet()
		{
			this.Tables.CollectionChanged += new CollectionChangeEventHandler(this.Tables_CollectionChanged);
		}

		private void Tables_CollectionChanged(object sender, CollectionChangeEventArgs e)
		{
			schemaChanged = true;
		}

		protected bool HasSchemaChanged()
		{
			return schemaChanged;
		}
	}
}
