using System;
using System.Data;
using System.Diagnostics;
using MemoDb;
using ServicedComponents;

namespace ServicedExample
{
	/// <summary>
	/// Creates each component of 021, 051 and 045, calls each of its methods and prints what they return; the
	/// components' Trace lines go to the console, so the life cycle shows in between.
	/// </summary>
	public class Client
	{
		[STAThread]
		static void Main(string[] args)
		{
			Trace.Listeners.Add(new ConsoleTraceListener());

			Console.WriteLine("-- ScDemo (021)");
			ScDemo scDemo = new ScDemo();
			Console.WriteLine(scDemo.HelloTest("홍길동"));

			Console.WriteLine("-- BasicDemo");
			BasicDemo basicDemo = new BasicDemo();
			Console.WriteLine(basicDemo.DoWork());

			Console.WriteLine("-- ConstructDemo");
			ConstructDemo constructDemo = new ConstructDemo();
			Console.WriteLine(constructDemo.getConstructString());

			Console.WriteLine("-- JITADemo");
			JITADemo jitaDemo = new JITADemo();
			jitaDemo.JITATest();

			Console.WriteLine("-- ObjectPoolingDemo");
			ObjectPoolingDemo poolingDemo = new ObjectPoolingDemo();
			poolingDemo.ObjectPoolingTest();

			Console.WriteLine("-- ScDemo1");
			ScDemo1 scDemo1 = new ScDemo1();
			Console.WriteLine(scDemo1.HelloTest("홍길동"));

			Console.WriteLine("-- ScTest");
			ScTest scTest = new ScTest();
			Console.WriteLine(scTest.HelloTest("홍길동"));

			Console.WriteLine("-- MemoDB (045)");
			MemoDB_Tx memo = new MemoDB_Tx();
			MemoDB_nTx list = new MemoDB_nTx();
			Console.WriteLine("InsertMemo: " + memo.InsertMemo("새 메모"));
			int id = PrintList(list.GetList());
			Console.WriteLine("UpdateMemo: " + memo.UpdateMemo(id, "고친 메모"));
			PrintList(list.GetList());
			Console.WriteLine("DeleteMemo: " + memo.DeleteMemo(id));
			PrintList(list.GetList());
		}

		/// <summary>
		/// Prints the memos of GetList and returns the id of the last one.
		/// </summary>
		private static int PrintList(DataSet ds)
		{
			int id = 0;
			Console.WriteLine("GetList:");
			foreach (DataRow row in ds.Tables["tbMemo"].Rows)
			{
				id = Convert.ToInt32(row["id"]);
				Console.WriteLine("  " + id + " " + row["memo"]);
			}
			return id;
		}
	}
}
