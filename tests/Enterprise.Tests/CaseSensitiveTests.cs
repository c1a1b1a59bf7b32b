using System;
using System.Data.SqlClient;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>003_CaseSensitive and 004_CaseSensitiveExample: DataTable.Select over pubs authors with CaseSensitive off and on.</summary>
    public class CaseSensitiveTests
    {
        [Fact]
        public void CaseSensitive_CountsFirstNamesBeginningWithSInBothModes()
        {
            int all = 0, anyCase = 0, lower = 0;
            using (var cn = new SqlConnection("server=localhost;uid=sa;pwd=;database=pubs"))
            {
                cn.Open();
                using (SqlDataReader r = new SqlCommand("SELECT au_fname FROM authors", cn).ExecuteReader())
                    while (r.Read())
                    {
                        all++;
                        if (r.GetString(0).StartsWith("s", StringComparison.OrdinalIgnoreCase)) anyCase++;
                        if (r.GetString(0).StartsWith("s", StringComparison.Ordinal)) lower++;
                    }
            }
            Assert.True(anyCase > lower && lower > 0, "pubs needs first names beginning with 'S' and with 's'");

            string output = Program.Run("CaseSensitive").Replace("\r", "");
            Assert.Equal("Total number of records found: " + all + "\n\n"
                + "-=-= Apply a filter without case-sensitive constraint -=-=\nTotal number of records found: " + anyCase + "\n\n"
                + "-=-= Apply a filter with case-sensitive constraint -=-=\nTotal number of records found: " + lower + "\n", output);
        }

        [Fact]
        public void CaseSensitiveExample_FindsKarsenOnlyWhenCaseIsIgnored()
        {
            string output = Program.Run("CaseSensitiveExample").Replace("\r", "");
            Assert.Equal("Found: Karsen\nNothing found\n", output);
        }
    }
}
