/*
 * Runs named console examples through Program.Run and checks either their printed text or the XML
 * files they leave behind. Examples that only read fixture files run with the test's own folder as
 * working directory. Examples that write files, or that need different inputs, run in a fresh
 * temporary folder that holds just the files copied or written into it. Output is split with Lines
 * before comparing, so the checks do not depend on the line-ending style.
 */
using System;
using System.IO;
using System.Xml;
using Xunit;

namespace Enterprise.Tests
{
    public class ConsolePartsTests
    {
        // The test's own folder: the parts' files read from C:\ and F:\ are copied here beside them
        // (C:/..., F:/... under MONO_IOMAP=all, as ./start.sh sets it).
        static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;

        /// <summary>
        /// Carriage returns are stripped before splitting on '\n', and empty entries are dropped,
        /// so "1200\r\n4800\r\n" becomes { "1200", "4800" } on any platform; blank lines in the
        /// output vanish as well.
        /// </summary>
        static string[] Lines(string output) =>
            output.Replace("\r", "").Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);

        /// <summary>
        /// Each call gets a new folder named after a Guid in "N" form (32 hex digits), so runs
        /// never share files; the "C:" subfolder copies the layout that Bin has.
        /// </summary>
        static string TempDir()
        {
            string dir = Path.Combine(Path.GetTempPath(), "enterprise-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(dir, "C:"));
            return dir;
        }

        [Fact]
        public void Example1_PrintsEachAuthorWithPayments()
        {
            string output = Program.Run("Example1");
            Assert.Contains("Author: Jane Marie Doe", output);
            Assert.Contains("Payment: 20.00$", output);
            Assert.Contains("Author: John Smith", output);
            Assert.Contains("Payment: 30.00$", output);
        }

        [Fact]
        public void ExpressionExamples_PrintTheComputedColumns()
        {
            Assert.Equal(new[] { "1200", "4800", "10800" }, Lines(Program.Run("ExpressionExample")));
            Assert.Equal(new[] { "ID1: False", "ID2: False", "ID3: True" }, Lines(Program.Run("ExpressionExample2")));
        }

        [Fact]
        public void HasChangesExample_ReportsTheAddedAuthor()
        {
            Assert.Equal(new[] { "True" }, Lines(Program.Run("HasChangesExample")));
        }

        [Fact]
        public void HasSchemaChangedExample_ReportsTheAddedTable()
        {
            Assert.Equal(new[] { "True" }, Lines(Program.Run("HasSchemaChangedExample")));
        }

        [Fact]
        public void InferXmlSchema_LeavesOutWhatOnlyTheIgnoredNamespaceMakesATable()
        {
            // Both examples must print the same two table lists around the dash line: first Author
            // and Payment, then Author alone.
            string[] expected = { "Author", "Payment", "-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=", "Author" };
            Assert.Equal(expected, Lines(Program.Run("InferXmlSchemaExample", workDir: Bin)));
            Assert.Equal(expected, Lines(Program.Run("InferXmlSchema", workDir: Bin)));
        }

        [Fact]
        public void EnforceConstraintsExample_TakesTheDuplicateOnceConstraintsAreOff()
        {
            // Compared as the raw string rather than through Lines, so even a single stray newline
            // in the output fails the test.
            Assert.Equal("", Program.Run("EnforceConstraintsExample", workDir: Bin));
        }

        [Fact]
        public void Example3_MarksEveryPaymentPaidInANewFile()
        {
            string dir = TempDir();
            // Only Payment.xml is copied, so the example reads and writes inside the isolated
            // folder; the final check confirms the source file itself is never marked paid.
            File.Copy(Path.Combine(Bin, "Payment.xml"), Path.Combine(dir, "Payment.xml"));
            Program.Run("Example3", workDir: dir);

            var done = new XmlDocument();
            done.Load(Path.Combine(dir, "Payment_Done.xml"));
            // Two Paid elements under Payment are expected, each set to "true", and both Author
            // elements must be carried into the new file.
            XmlNodeList paid = done.SelectNodes("/DorbevelAuthors/Payment/Paid");
            Assert.Equal(2, paid.Count);
            foreach (XmlNode node in paid)
                Assert.Equal("true", node.InnerText);
            Assert.Equal(2, done.SelectNodes("/DorbevelAuthors/Author").Count);
            Assert.DoesNotContain("<Paid>true</Paid>", File.ReadAllText(Path.Combine(dir, "Payment.xml")));
        }

        [Fact]
        public void HasErrorExample_PrintsTheDuplicateKeyInsteadOfMerging()
        {
            // The fixture files in Bin hold a key clash, so the example prints the error line and
            // nothing else.
            Assert.Equal(new[] { "Error, duplicate primary key value" }, Lines(Program.Run("HasErrorExample", workDir: Bin)));
        }

        [Fact]
        public void HasErrorExample_MergesWhenNoKeyClashes_EvenWithAQuoteInTheKey()
        {
            string dir = TempDir();
            // The schema is copied from Bin, while Authors.XML is written from scratch with two
            // distinct ids, one of them containing an apostrophe; with no clash, the merge has to
            // go through.
            File.Copy(Path.Combine(Bin, "C:", "AuthorsSchema.XML"), Path.Combine(dir, "C:", "AuthorsSchema.XML"));
            File.WriteAllText(Path.Combine(dir, "C:", "Authors.XML"),
                "<XMLDataSet><authors><au_id>333-33-3333</au_id><au_fname>Ann</au_fname><au_lname>Lee</au_lname>" +
                "<contract>true</contract></authors><authors><au_id>O'Brien</au_id><au_fname>Pat</au_fname>" +
                "<au_lname>O'Brien</au_lname><contract>false</contract></authors></XMLDataSet>");
            Assert.Equal(new[] { "Merge done!" }, Lines(Program.Run("HasErrorExample", workDir: dir)));
        }
    }
}
