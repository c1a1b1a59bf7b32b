/*
 * Runs the CADOExceptions console program once for the whole test class and checks its captured
 * output for the messages each exception demo prints. The class fixture Run does that single run,
 * answering every pause with a newline, and the three facts read only its shared Output. Because
 * the program deletes customer PARIS from Northwind, Run restores that row both before the run and
 * afterwards, even when the run throws.
 */
using System;
using System.Data.SqlClient;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>002_CADOExceptions: one run of the interactive program (Enter at every pause) against Northwind.</summary>
    public class ExceptionDemoTests : IClassFixture<ExceptionDemoTests.Run>
    {
        const string Northwind = "server=localhost;initial catalog=northwind;uid=sa;pwd=;";
        readonly string output;

        /// <summary>
        /// xUnit creates one Run for the class and passes that same instance to every test, so the
        /// program runs only once.
        /// </summary>
        public ExceptionDemoTests(Run run) { output = run.Output; }

        /// <summary>Puts customer PARIS back as db/Northwind.sql has it: every run of the program deletes it.</summary>
        static void RestoreParis()
        {
            using (var cn = new SqlConnection(Northwind))
            {
                cn.Open();
                // Deleting first means the insert that follows never collides, whether or not
                // PARIS is still there.
                var del = new SqlCommand("DELETE FROM Customers WHERE CustomerID = @id", cn);
                del.Parameters.AddWithValue("@id", "PARIS");
                del.ExecuteNonQuery();
                var ins = new SqlCommand("INSERT INTO Customers (CustomerID, CompanyName, ContactName, ContactTitle, Address, City, "
                    + "PostalCode, Country, Phone, Fax) VALUES (@id, @company, @contact, @title, @address, @city, @zip, @country, @phone, @fax)", cn);
                // Names and values are paired by index, so both arrays must keep the same length
                // and order.
                string[] names = { "@id", "@company", "@contact", "@title", "@address", "@city", "@zip", "@country", "@phone", "@fax" };
                string[] values = { "PARIS", "Comptoir de la Seine", "Lucie Marchand", "Marketing Manager", "8, quai des Orfevres", "Paris",
                    "75001", "France", "(1) 55.55.01.23", "(1) 55.55.01.24" };
                for (int i = 0; i < names.Length; i++) ins.Parameters.AddWithValue(names[i], values[i]);
                ins.ExecuteNonQuery();
            }
        }

        public class Run
        {
            public readonly string Output;
            public Run()
            {
                RestoreParis();
                // Twenty newlines answer every pause; carriage returns are removed so the asserts'
                // '\n' matches on any platform.
                try { Output = Program.Run("CADOExceptions", new string('\n', 20)).Replace("\r", ""); }
                finally { RestoreParis(); }
            }
        }

        [Fact]
        public void InMemoryDemos_PrintEachExpectedException()
        {
            // Pairs of heading and message, in the order the program prints them.
            string[] expected = {
                "Constraint Exception:", "Value '10248' is already present.",
                "Duplicate Name:", "A DataTable named 'customers' already belongs to this DataSet.",
                "Evaluation exception:", "Cannot find column [UnitPrice].",
                "Row Changing . . . ", "Cannot call BeginEdit() inside the RowChanging event.",
                "Invalid Constraint:", "Parent Columns and Child Columns don't have type-matching columns.",
                "Missing key:", "Table doesn't have a primary key.",
                "No null values:", "Column 'CustomerID' does not allow nulls.",
                "Row not in table:", "Cannot perform this operation on a row not in the table.",
                "Syntax Error:", "Missing operand before '/' operator.",
                "Version Not Available:", "There is no Proposed data to access.",
                "DataException:", "ParentKey and ChildKey are identical.",
                "Deleted row:", "Deleted row information cannot be accessed through the row." };
            // Each search starts just past the previous match, so the texts must appear in this
            // order. For example, "Duplicate Name:" is looked for only after the end of "Value
            // '10248' is already present.".
            int at = 0;
            foreach (string text in expected)
            {
                int found = output.IndexOf(text, at, StringComparison.Ordinal);
                Assert.True(found >= 0, "missing, in order: " + text);
                at = found + text.Length;
            }
        }

        [Fact]
        public void SqlError_PrintsTheServersErrorForTheMissingProcedure()
        {
            Assert.Contains("Error processing stored procedure:\n", output);
            Assert.Contains("NonexistentProc", output);
            // The error number follows a tab and ends the line.
            Assert.Contains("Error number:\t2812\n", output);
        }

        [Fact]
        public void Concurrency_UpdatingTheDeletedCustomerRaisesDBConcurrencyException()
        {
            // The search is limited to text after the DbConcurrency heading, so the message must
            // come from that demo.
            string tail = output.Substring(output.IndexOf("DbConcurrency:", StringComparison.Ordinal));
            Assert.Contains("Concurrency violation: the UpdateCommand affected 0 of the expected 1 records.", tail);
            // The output must end with the last prompt followed by five line ends.
            Assert.EndsWith("Hit Enter to continue.\n\n\n\n\n", output);
        }
    }
}
