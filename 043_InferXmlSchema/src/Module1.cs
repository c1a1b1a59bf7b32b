/*
 * Infers a DataSet schema from one XML file twice, the second time ignoring a namespace, and
 * prints the table names each inference yields.
 */
using System;
using System.Data;

namespace InferXmlSchema
{
	internal sealed class Module1
	{
		[STAThread()]
		public static void Main()
		{
			DataSet mydataset1 = new DataSet();

			// Null ignores no namespaces, so elements from every namespace may become tables.
			mydataset1.InferXmlSchema("F:\\ADO.NET\\Chapter5\\Dorbevel.xml", null);

			foreach (DataTable mytable1 in mydataset1.Tables)
					Console.WriteLine(mytable1.TableName);

			Console.WriteLine("-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=");

			DataSet mydataset2 = new DataSet();

			// Elements in this namespace are skipped during inference, so their tables are missing
			// from this list.
			mydataset2.InferXmlSchema("F:\\ADO.NET\\Chapter5\\Dorbevel.xml", new string[] {"urn:schemas-dorbevel-com:wroxdata"});

			foreach (DataTable mytable2 in mydataset2.Tables)
				Console.WriteLine(mytable2.TableName);

			return;
		}
	}
}
