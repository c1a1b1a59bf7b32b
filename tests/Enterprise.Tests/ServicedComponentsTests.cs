/*
 * Runs the ServicedExample program through Program.Run and checks each printed section for its
 * components' calls in their expected order. It also checks that the memo section inserts, changes
 * and deletes a memo. The last test calls the memo classes directly: a failing transactional
 * insert must leave the row count unchanged, and changes to a missing id must affect zero rows.
 */
using System;
using System.Data;
using System.Linq;
using MemoDb;
using ServicedComponents;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>The COM+ components of 021, 045 and 051 under the stand-in host (stubs/EnterpriseServices).</summary>
    public class ServicedComponentsTests
    {
        /// <summary>Asserts that the lines appear in this order (others may lie between them).</summary>
        static void InOrder(string output, params string[] lines)
        {
            int at = 0;
            foreach (string line in lines)
            {
                // Appending NewLine means each text must end a line, though it may still be the
                // tail of a longer one: "Activate()" matches "ScDemo1 : Activate()".
                int found = output.IndexOf(line + Environment.NewLine, at, StringComparison.Ordinal);
                Assert.True(found >= 0, $"'{line}' after position {at} in:\n{output}");
                // The next search starts past this match, so a repeated text such as "GetList:"
                // must appear again further on.
                at = found + line.Length;
            }
        }

        /// <summary>
        /// Splits the output at each "-- " and takes the first piece starting with the name. A name
        /// that starts no piece makes First throw, failing the test.
        /// </summary>
        static string Section(string output, string name) =>
            output.Split(new[] { "-- " }, StringSplitOptions.None).First(s => s.StartsWith(name));

        [Fact]
        public void Example_CallsEachComponentInItsLifeCycle()
        {
            string output = Program.Run("ServicedExample");
            InOrder(Section(output, "ScDemo (021)"), "Default Object construction", "Construct(string constructString)",
                "Activate()1111111", "HelloTest(string userName)", "Deactivate()", "홍길동님 안녕하세요?");
            InOrder(Section(output, "BasicDemo"), "COM+ 메소드 호출!  ");
            InOrder(Section(output, "ConstructDemo"), "기본 구성 문자열");
            InOrder(Section(output, "JITADemo"), "클레스 생성자 : JITADemo()", "Activate()", "JITATest()", "Deactivate()");
            InOrder(Section(output, "ObjectPoolingDemo"), "Activate()", "ObjectPoolingTest()", "Deactivate()", "CanBePooled()");
            InOrder(Section(output, "ScDemo1"), "ScDemo1 : Activate()", "ScDemo1 : HelloTest(string userName)",
                "ScDemo1 : Deactivate()", "ScDemo1 : CanBePooled()", "홍길동님 안녕하세요?");
            InOrder(Section(output, "ScTest"), "Activate()", "HelloTest(string userName)", "Deactivate()", "CanBePooled()",
                "홍길동님 안녕하세요?");
        }

        [Fact]
        public void Example_AddsChangesAndDeletesAMemo()
        {
            string memo = Section(Program.Run("ServicedExample"), "MemoDB (045)");
            InOrder(memo, "InsertMemo: 1", "GetList:", " 새 메모", "UpdateMemo: 1", "GetList:", " 고친 메모", "DeleteMemo: 1", "GetList:");
            // Only the listing after DeleteMemo is checked, so the earlier listings that showed
            // the changed memo don't count.
            string last = memo.Substring(memo.LastIndexOf("GetList:"));
            Assert.DoesNotContain("고친 메모", last);
            Assert.Contains("회의 자료 준비", last);
        }

        /// <summary>
        /// Counts rows through the non-transactional class, so the reading is independent of the
        /// instance under test.
        /// </summary>
        static int Memos() => new MemoDB_nTx().GetList().Tables["tbMemo"].Rows.Count;

        [Fact]
        public void MemoDb_AFailedStatementRollsTheTransactionBack()
        {
            int before = Memos();
            var memo = new MemoDB_Tx();
            Assert.ThrowsAny<Exception>(() => memo.InsertMemo(null));
            // An equal count after the thrown insert shows the transaction was rolled back.
            Assert.Equal(before, Memos());
            Assert.Equal(0, memo.DeleteMemo(-1));
            Assert.Equal(0, memo.UpdateMemo(-1, "없는 메모"));
        }
    }
}
