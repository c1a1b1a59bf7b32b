using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace Enterprise.Tests
{
	/// <summary>The C# WinForms programs 013, 014, 020, 024, 026, 030 and 033: each form created here (Mono needs a
	/// display: run under xvfb-run), its wired events raised and its grids and controls checked. Message boxes are
	/// closed as soon as they show; their "caption: text" is what a test reads.</summary>
	public class WinFormsTests
	{
		const BindingFlags All = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;

		static T Get<T>(object o, string field) { return (T)o.GetType().GetField(field, All).GetValue(o); }

		/// <summary>Raises a control's Click event (or a form's Load) as a user's click would.</summary>
		static void Raise(Control c, string onEvent = "OnClick")
		{
			try { c.GetType().GetMethod(onEvent, All, null, new[] { typeof(EventArgs) }, null).Invoke(c, new object[] { EventArgs.Empty }); }
			catch (TargetInvocationException e) { throw e.InnerException; }
		}

		/// <summary>Runs the action; every message box it shows is closed at once and recorded as "caption: text".</summary>
		static List<string> Boxes(Action action)
		{
			var shown = new List<string>();
			var timer = new System.Windows.Forms.Timer { Interval = 50 };
			timer.Tick += delegate
			{
				foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToArray())
				{
					shown.Add(box.Text + ": " + Get<string>(box, "msgbox_text"));
					box.DialogResult = DialogResult.OK;
				}
			};
			timer.Start();
			try { action(); }
			finally { timer.Dispose(); }
			return shown;
		}

		static void PumpUntil(Func<bool> done)
		{
			for (DateTime end = DateTime.Now.AddSeconds(30); !done() && DateTime.Now < end; Thread.Sleep(20))
				Application.DoEvents();
		}

		[Fact]
		public void CsAsync013_OpenReportsFromTheWorkerThread_CloseCloses()
		{
			using (var form = new csAsync.Form1())
			{
				IntPtr handle = form.Handle; // BeginInvoke from the worker thread needs the window
				var open = Get<Button>(form, "m_btnOpen");
				var close = Get<Button>(form, "m_btnClose");
				var conn = Get<SqlConnection>(form, "m_sqlConn");

				List<string> boxes = Boxes(() =>
				{
					Raise(open);
					Assert.False(open.Enabled);
					PumpUntil(() => open.Enabled || close.Enabled);
				});

				// The SSPI login needs NTLM_USER_FILE (./start.sh sets it) for Mono's client to log in at all.
				Assert.Equal(new[] { "OnNotifyConnection: Connected" }, boxes);
				Assert.Equal(ConnectionState.Open, conn.State);
				Assert.True(close.Enabled);
				Assert.False(open.Enabled);

				Raise(close);
				Assert.Equal(ConnectionState.Closed, conn.State);
				Assert.True(open.Enabled);
				Assert.False(close.Enabled);

				// A failed Open reports its error, and the still closed connection offers Open again.
				open.Enabled = false;
				MethodInfo notify = form.GetType().GetMethod("OnNotifyConnection", All);
				Assert.Equal(new[] { "OnNotifyConnection: Login failed" },
					Boxes(() => notify.Invoke(form, new object[] { "Login failed" })));
				Assert.True(open.Enabled);
				Assert.False(close.Enabled);
			}
		}

		[Fact]
		public void CsEventsInfoState014_ConnectDisconnect_ShowEachStateAndInfoMessage()
		{
			using (var form = new csEventsInfoState.Form1())
			{
				var connect = Get<Button>(form, "m_btnConnect");
				var disconnect = Get<Button>(form, "m_btnDisconnect");
				var conn = Get<SqlConnection>(form, "m_sqlConn");

				Assert.Equal(new[] { ": Open" }, Boxes(() => Raise(connect)));
				Assert.False(connect.Enabled);
				Assert.True(disconnect.Enabled);

				// Each line the server prints arrives as an info message: one box each.
				Assert.Equal(new[] { "localhost: first", "localhost: second" },
					Boxes(() => new SqlCommand("PRINT 'first'; PRINT 'second'", conn).ExecuteNonQuery()));

				Assert.Equal(new[] { ": Closed" }, Boxes(() => Raise(disconnect)));
				Assert.True(connect.Enabled);
				Assert.False(disconnect.Enabled);

				// A server that does not answer: the Open error is shown and Connect is offered again.
				conn.ConnectionString = "data source=127.0.0.1,1;initial catalog=Northwind;user id=sa;connect timeout=2;";
				string error = Assert.Single(Boxes(() => Raise(connect)));
				Assert.StartsWith("Open Error: ", error);
				Assert.True(connect.Enabled);
				Assert.False(disconnect.Enabled);
			}
		}

		[Fact]
		public void BlobExample020_LoadShowsAuthor1Photo()
		{
			using (var form = new BlobExample.Form1())
			{
				Raise(form, "OnLoad");
				var photo = Get<PictureBox>(form, "pbPhoto").Image;
				Assert.NotNull(photo);
				Assert.Equal(new System.Drawing.Size(64, 64), photo.Size);
			}
		}

		[Fact]
		public void WindowsApplication20_024_CustomersInGrid_MergeXml_CheckErrors()
		{
			using (var form = new WindowsApplication20.Form1())
			{
				Raise(form, "OnLoad");
				var grid = Get<DataGrid>(form, "dataGrid1");
				var customers = ((DataSet)grid.DataSource).Tables["Customers"];
				int before = customers.Rows.Count;
				Assert.Contains(customers.Rows.Cast<DataRow>(), r => (string)r["CustomerID"] == "AMBER");

				// Merge shows the StartupPath, then reads xmldata.xml there: the test host's folder has none (beside
				// the program, its two customers are appended to the grid's table).
				Exception missing = null;
				Assert.Equal(new[] { ": " + Application.StartupPath },
					Boxes(() => missing = Record.Exception(() => Raise(Get<Button>(form, "button1")))));
				Assert.IsType<FileNotFoundException>(missing);
				Assert.StartsWith(Application.StartupPath, ((FileNotFoundException)missing).FileName);
				Assert.EndsWith("xmldata.xml", ((FileNotFoundException)missing).FileName);
				Assert.Equal(before, customers.Rows.Count);

				// Check Errors prints each row's column errors once, then clears them.
				string clean = Printed(() => Raise(Get<Button>(form, "btnCheckErrors")));
				Assert.Contains("Table without Error(s): Customers", clean);
				customers.Rows[1].SetColumnError("City", "unknown city");
				string errors = Printed(() => Raise(Get<Button>(form, "btnCheckErrors")));
				Assert.Contains("Table with Error(s): Customers", errors);
				Assert.Contains("Row in error 1", errors);
				Assert.Contains("Column in Error: City, Error: unknown city", errors);
				Assert.False(customers.HasErrors);
			}
		}

		static string Printed(Action action)
		{
			lock (Program.ConsoleLock)
			{
				TextWriter old = Console.Out;
				var output = new StringWriter();
				Console.SetOut(output);
				try { action(); }
				finally { Console.SetOut(old); }
				return output.ToString();
			}
		}

		[Fact]
		public void WindowsApplication22_026_FillBindsViewAndTable()
		{
			using (var form = new WindowsApplication22.Form1())
			{
				var table = Get<DataTable>(form, "m_userTable");
				var view = Get<DataView>(form, "m_userView");
				Assert.Null(Get<DataGrid>(form, "dataGrid1").DataSource);

				Raise(Get<Button>(form, "button1"));
				Assert.Same(view, Get<DataGrid>(form, "dataGrid1").DataSource);
				Assert.Same(table, Get<DataGrid>(form, "dataGrid2").DataSource);

				// contactname is the key; the view sorts by it and refuses deletes, the table allows them.
				Assert.Equal(new[] { "contactname" }, table.PrimaryKey.Select(c => c.ColumnName));
				var names = view.Cast<DataRowView>().Select(r => (string)r["contactname"]).ToList();
				Assert.Equal(names.OrderBy(n => n, StringComparer.CurrentCulture), names);
				Assert.Throws<DataException>(() => view.Delete(0));
				int count = table.Rows.Count;
				table.Rows[0].Delete();
				Assert.Equal(count - 1, view.Count);
			}
		}

		[Fact]
		public void DataViewDemo030_FillShowsUsers_DeletedRowsMoveToSecondGrid()
		{
			using (var form = new DataViewDemo.Form1())
			{
				Raise(Get<Button>(form, "button1"));
				var users = (DataView)Get<DataGrid>(form, "dataGrid1").DataSource;
				var deleted = (DataView)Get<DataGrid>(form, "dataGrid2").DataSource;
				Assert.Equal(8, users.Count);
				Assert.Equal(0, deleted.Count);

				users.Delete(2);
				Assert.Equal(7, users.Count);
				Assert.Equal("SAMPLES", Assert.Single(deleted.Cast<DataRowView>())["USER_NAME"]);

				// A row added since the last AcceptChanges leaves no Deleted row behind.
				DataRowView added = users.AddNew();
				added["USER_ID"] = 9;
				added.EndEdit();
				added.Delete();
				Assert.Equal(7, users.Count);
				Assert.Equal(1, deleted.Count);
			}
		}

		[Fact]
		public void WindowsApplication1_033_AuthorsWithPermissionBoxes_ClickShowsAuId()
		{
			using (var form = new WindowsApplication1.Form1())
			{
				var grid = Get<DataGrid>(form, "dgAuthors");
				IntPtr handle = grid.Handle; // the grid's current row can only be set on a created window
				var view = Get<DataView>(form, "dvAuthors");
				Assert.Same(view, grid.DataSource);
				Assert.True(view.Count > 2);

				foreach (string name in new[] { "chkAllowEdit", "chkAllowNew", "chkAllowDelete" })
				{
					var box = Get<CheckBox>(form, name);
					PropertyInfo allowed = typeof(DataView).GetProperty(name.Substring(3));
					box.Checked = false;
					Assert.False((bool)allowed.GetValue(view));
					box.Checked = true;
					Assert.True((bool)allowed.GetValue(view));
				}

				grid.CurrentRowIndex = 2;
				Assert.Equal(new[] { ": " + view[2]["au_id"] }, Boxes(() => Raise(grid)));
			}
		}
	}
}
