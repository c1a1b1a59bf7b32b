/*
 * Builds an in-memory DataSet holding an authors table and a payments table, fills each with two
 * rows, links them by author ID with a DataRelation, and then prints every author followed by that
 * author's payments. The relation is added after both tables are filled, so the existing rows must
 * already satisfy it.
 */
using System;
using System.Data;
using System.Data.SqlTypes;
using System.Runtime.CompilerServices;

namespace Example1
{
    static class Module1
    {
        [STAThread]
        public static void Main()
        {
            DataTable authors = new DataTable("tabAuthors");
            var authObj1 = new DataColumn("AuthorID", typeof(int));

            // assigning unique properties to Author ID
            authObj1.Unique = true;
            // With AllowDBNull false, Rows.Add rejects any author row whose ID is left unset.
            authObj1.AllowDBNull = false;
            authors.Columns.Add(authObj1);

            var authObj2 = new DataColumn("Author_FirstName", typeof(string));
            authObj2.MaxLength = 50;
            authObj2.AllowDBNull = false;
            authors.Columns.Add(authObj2);

            var authObj3 = new DataColumn("Author_LastName", typeof(string));
            authObj3.MaxLength = 50;
            authObj3.AllowDBNull = false;
            authors.Columns.Add(authObj3);

            // setting up the DataSet
            DataSet data = new DataSet("DorbevelAuthors");
            data.Tables.Add(authors);

            DataTable payments = new DataTable("tabPayments");
            var payObj1 = new DataColumn("AuthorID", typeof(int));
            // Because this child key is unique, each author can own at most one payment row; a
            // second payment for author 1 would fail on Rows.Add.
            payObj1.Unique = true;
            payObj1.AllowDBNull = false;
            payments.Columns.Add(payObj1);

            var payObj2 = new DataColumn("PaymentID", typeof(int));
            payObj2.Unique = true;
            payObj2.AllowDBNull = false;
            // PaymentID is filled in by NewRow, so the payment rows below never set it: the first
            // gets 1 and the second gets 2.
            payObj2.AutoIncrement = true;
            payObj2.AutoIncrementSeed = 1;
            payObj2.AutoIncrementStep = 1;
            payments.Columns.Add(payObj2);

            var payObj3 = new DataColumn("Payment", typeof(SqlMoney));
            payObj3.AllowDBNull = false;
            payments.Columns.Add(payObj3);

            data.Tables.Add(payments);

            // inserting new rows to the Authors table
            DataRow newRow;
            // Index 0 is the authors table because it was added to the DataSet first.
            newRow = data.Tables[0].NewRow();
            newRow["AuthorID"] = 1;
            newRow["Author_FirstName"] = "Jane Marie";
            newRow["Author_LastName"] = "Doe";
            data.Tables[0].Rows.Add(newRow);

            // inserting another values
            newRow = data.Tables[0].NewRow();
            newRow["AuthorID"] = 2;
            newRow["Author_FirstName"] = "John";
            newRow["Author_LastName"] = "Smith";
            data.Tables[0].Rows.Add(newRow);

            // inserting rows to the Payments table

            // first row
            newRow = data.Tables["tabPayments"].NewRow();
            newRow["AuthorID"] = 1;
            newRow["Payment"] = 20;
            data.Tables["tabPayments"].Rows.Add(newRow);

            // second row
            newRow = data.Tables["tabPayments"].NewRow();
            newRow["AuthorID"] = 2;
            newRow["Payment"] = 30;
            data.Tables["tabPayments"].Rows.Add(newRow);

            // a DataRelation - this line is used to create the relationship
            DataRelation relation = new DataRelation("AuthorsToPaymentRel", authObj1, payObj1);
            // Adding the relation also creates a foreign-key constraint on the payments AuthorID,
            // which checks that each existing payment points at an existing author; IDs 1 and 2
            // both match.
            data.Relations.Add(relation);

            // outputing the data for every author
            foreach (DataRow author in data.Tables["tabAuthors"].Rows)
            {
                // For author 1 this prints "Author: Jane Marie Doe", and GetChildRows then yields
                // the single payment row, printing its value of 20.
                Console.WriteLine("Author: {0} {1}", RuntimeHelpers.GetObjectValue(author["Author_FirstName"]),
                    RuntimeHelpers.GetObjectValue(author["Author_LastName"]));
                // listing his payments
                foreach (DataRow payment in author.GetChildRows(relation))
                    Console.WriteLine("Payment: {0}$", RuntimeHelpers.GetObjectValue(payment["Payment"]));
            }
        }
    }
}
