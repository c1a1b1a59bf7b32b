/*
 * Fetches four example pages of the 005_Chapter02 sample with Web.Get and checks the returned HTML
 * for fragments: a control's ID padded with &nbsp; beside its type name, the count printed after
 * "__PAGE", and text that must be absent.
 */
using Xunit;

namespace Enterprise.Tests
{
    public class Chapter02Tests
    {
        const string Part = Web.Samples + "005_Chapter02/";

        [Fact]
        public void Ex02_ListsThePagesDirectChildren()
        {
            string page = Web.Get(Part + "Ex02/Chap02_Ex02.aspx");
            Assert.Contains("Form1&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;System.Web.UI.HtmlControls.HtmlForm", page);
            Assert.Contains("__PAGE 컨트롤에 포함된 컨트롤 수 : 3", page);
            // Ex02 reports a count of 3 and Label2 must not appear in its list, while Ex03 below
            // finds Label2 and reports 8.
            Assert.DoesNotContain("Label2&nbsp;", page);
        }

        [Fact]
        public void Ex03_ListsTheFormsChildrenToo()
        {
            string page = Web.Get(Part + "Ex03/chap02_03.aspx");
            Assert.Contains("Label2&nbsp;&nbsp;&nbsp;&nbsp;System.Web.UI.WebControls.Label", page);
            Assert.Contains("__PAGE 컨트롤에 포함된 컨트롤 수 : 8", page);
        }

        [Fact]
        public void Ex04_ShowsTheLiteralText()
        {
            string page = Web.Get(Part + "Ex04/chap02_04.aspx");
            Assert.Contains("<font color='red' >&lt;br&gt;", page);
            Assert.Contains("__PAGE 컨트롤에 포함된 컨트롤 수 : 8", page);
        }

        [Fact]
        public void Ex05_ListsTheTreeBuiltInCode()
        {
            string page = Web.Get(Part + "Ex05/chap02_05.aspx");
            Assert.Contains("Char02_05&nbsp;&nbsp;&nbsp;&nbsp;System.Web.UI.HtmlControls.HtmlForm", page);
            Assert.Contains("ASP.NET의 출력", page);
            Assert.Contains("__PAGE 컨트롤에 포함된 컨트롤 수 : 8", page);
        }
    }
}
