/*
 * Infers table structure from one XML file twice, printing each resulting table name so the two
 * runs can be compared.
 */
using System;
using System.Data;
namespace InferXmlSchemaExample
{
	class XmlSchemaInferenceDemo
	{
		static void Main( string[] args )
		{
			
			DataSet dataSet1 = new DataSet(); 
			// A null namespace array excludes nothing, so every element can become a table.
			dataSet1.InferXmlSchema( @"F:\ADO.NET\Chapter5\C#\DataSet samples\InferXmlSchema\Dorbevel.xml", null );

			foreach( DataTable table in dataSet1.Tables ) 
				Console.WriteLine( table.TableName ); 

			Console.WriteLine( "-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=" );
			DataSet dataSet2 = new DataSet(); 
			// Elements in the listed namespace are ignored during inference, so their tables are
			// missing from this list.
			dataSet2.InferXmlSchema( @"F:\ADO.NET\Chapter5\C#\DataSet samples\InferXmlSchema\Dorbevel.xml", new string[] {"urn:schemas-dorbevel-com:wroxdata" } ); 

			foreach( DataTable table in dataSet2.Tables ) 
				Console.WriteLine( table.TableName ); 
			
		}
	}
}
