using Xunit;

namespace Enterprise.Tests
{
    public class ConsolePartsTests
    {
        [Fact]
        public void Example1_PrintsEachAuthorWithPayments()
        {
            string output = Program.Run("Example1");
            Assert.Contains("Author: Jane Marie Doe", output);
            Assert.Contains("Payment: 20.00$", output);
            Assert.Contains("Author: John Smith", output);
            Assert.Contains("Payment: 30.00$", output);
        }
    }
}
