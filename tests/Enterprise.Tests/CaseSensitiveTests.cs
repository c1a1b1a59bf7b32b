using Xunit;

namespace Enterprise.Tests
{
    /// <summary>003_CaseSensitive and 004_CaseSensitiveExample: DataTable.Select over pubs authors with CaseSensitive off and on.</summary>
    public class CaseSensitiveTests
    {
        [Fact]
        public void CaseSensitive_CountsFirstNamesBeginningWithSInBothModes()
        {
            // db/pubs.sql: 8 authors; Sabine, Stellan and sol begin with an 's' of either case, sol alone with a lower-case one.
            string output = Program.Run("CaseSensitive").Replace("\r", "");
            Assert.Equal("Total number of records found: 8\n\n"
                + "-=-= Apply a filter without case-sensitive constraint -=-=\nTotal number of records found: 3\n\n"
                + "-=-= Apply a filter with case-sensitive constraint -=-=\nTotal number of records found: 1\n", output);
        }

        [Fact]
        public void CaseSensitiveExample_FindsKarsenOnlyWhenCaseIsIgnored()
        {
            string output = Program.Run("CaseSensitiveExample").Replace("\r", "");
            Assert.Equal("Found: Karsen\nNothing found\n", output);
        }
    }
}
