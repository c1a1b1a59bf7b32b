/*
 * Drives pages of the 006_Chapter04 sample. Some tests fetch a page once and look for its output
 * in a fixed order. Others open a page in a Web.Browser client and post a form back with
 * Web.PostBack, using the page that Web.Open returned as the base of the post. Check wraps that
 * open-then-post pair for the regular-expression pages Ex05 and Ex06, sending a pattern, a text
 * and the button's name.
 */
using System.Collections.Generic;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    public class Chapter04Tests
    {
        const string Part = Web.Samples + "006_Chapter04/";

        /// <summary>
        /// Each call gets a new client, so nothing carries over between checks. The keys txtExpr,
        /// txtString and Button1 are posted as they stand and must match the page's control names.
        /// Posting the button's name with its caption is how ASP.NET tells which button raised the
        /// postback.
        /// </summary>
        static string Check(string page, string pattern, string text)
        {
            using (var browser = Web.Browser())
            {
                string url = Part + page;
                string form = Web.Open(browser, url);
                return Web.PostBack(browser, url, form,
                    new Dictionary<string, string> { { "txtExpr", pattern }, { "txtString", text }, { "Button1", "검사" } });
            }
        }

        [Fact]
        public void Ex01_ListsArrayListAndQueueInOrder()
        {
            string page = Web.Get(Part + "Ex01/Chap04_Ex01.aspx");
            Assert.Contains("ArrayList(foreach 사용) : <br>&nbsp;&nbsp;영희<br>&nbsp;&nbsp;철이<br>&nbsp;&nbsp;숙이<br>&nbsp;&nbsp;똘이", page);
            Assert.Contains("Queue(IEnumerator 사용) : <br>&nbsp;&nbsp;하나<br>&nbsp;&nbsp;둘<br>&nbsp;&nbsp;셋<br>&nbsp;&nbsp;넷", page);
        }

        [Fact]
        public void Ex02_SearchesBeforeAndAfterSorting()
        {
            string page = Web.Get(Part + "Ex02/Chap04_Ex02.aspx");
            Assert.Contains("박지성은 ArrayList에서 5번째", page);
            Assert.Contains("박지성은 ArrayList에서 2번째", page);
            Assert.Contains("조성진은 선수 아님", page);
            Assert.Contains("Insert메소드로 전방 공격수 추가 :<br>&nbsp;&nbsp;황선홍<br>&nbsp;&nbsp;안정환<br>", page);
            Assert.Contains("alAll[4] : 이운재", page);
        }

        [Fact]
        public void Ex03_UpdatesAndRemovesHashtableEntries()
        {
            string page = Web.Get(Part + "Ex03/Chap04_Ex03.aspx");
            Assert.Contains("김태영 : DK", page);
            // The page is split at the heading "두 선수 삭제 후". The part before must report 홍명보 as
            // present, and the part after must report him absent and no longer mention 박지성. If the
            // heading is missing, IndexOf gives -1 and Substring throws.
            int removed = page.IndexOf("두 선수 삭제 후");
            Assert.Contains("홍명보 선수가 포함되 있음", page.Substring(0, removed));
            Assert.Contains("홍명보 선수가 없음", page.Substring(removed));
            Assert.DoesNotContain("박지성", page.Substring(removed));
        }

        [Fact]
        public void Ex04_StackPopsLastFirst_QueueDequeuesFirstFirst()
        {
            string page = Web.Get(Part + "Ex04/Chap04_Ex04.aspx");
            Assert.Contains("Stack에서 Pop : <br>&nbsp;&nbsp;5<br>&nbsp;&nbsp;4<br>&nbsp;&nbsp;3<br>&nbsp;&nbsp;2<br>&nbsp;&nbsp;1<br>", page);
            Assert.Contains("Queue에서 Dequeue : <br>&nbsp;&nbsp;1<br>&nbsp;&nbsp;2<br>&nbsp;&nbsp;3<br>&nbsp;&nbsp;4<br>&nbsp;&nbsp;5<br>", page);
        }

        [Fact]
        public void Ex05_TellsMatchFromNoMatch_AsksForAMissingPattern_AndRefusesAWrongOne()
        {
            Assert.Contains("정규식 패턴과 일치하는 문자열입니다.", Check("Ex05/Chap04_Ex05.aspx", @"\d+", "abc 123"));
            Assert.Contains("정규식 패턴과 일치하지안는 문자열입니다.", Check("Ex05/Chap04_Ex05.aspx", @"^\d+$", "abc"));
            // An empty pattern and the unbalanced "(abc" each get their own message instead of a
            // match result.
            Assert.Contains("정규식을 입력하세요.", Check("Ex05/Chap04_Ex05.aspx", "", "abc"));
            Assert.Contains("올바르지 않은 정규식 패턴입니다.", Check("Ex05/Chap04_Ex05.aspx", "(abc", "abc"));
        }

        [Fact]
        public void Ex06_ListsEveryMatchTwice_OrNone_AndRefusesAWrongPattern()
        {
            string page = Check("Ex06/Chap04_Ex06.aspx", @"\d+", "abc 123 de 45");
            // Each match line must appear exactly twice, not just once. Worked through "abc 123 de
            // 45": "123" starts at index 4 after "abc " and "45" at index 11 after " de ".
            Assert.Equal(2, Regex.Matches(page, "위치:4&nbsp;&nbsp;&nbsp;검색된문자열:123<br>").Count);
            Assert.Equal(2, Regex.Matches(page, "위치:11&nbsp;&nbsp;&nbsp;검색된문자열:45<br>").Count);
            Assert.Contains("정규식 패턴과 일치하지안는 문자열입니다.", Check("Ex06/Chap04_Ex06.aspx", "x", "abc"));
            Assert.Contains("올바르지 않은 정규식 패턴입니다.", Check("Ex06/Chap04_Ex06.aspx", "(abc", "abc"));
        }

        [Fact]
        public void Ex07_LaysOutTheSkin_AndTheButtonCopiesTheText()
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "Ex07/Chap04_Ex07.aspx";
                string page = Web.Open(browser, url);
                // The heading's date must be filled in with a four-digit year and a two-digit
                // month and day, and no "{{" placeholder may be left in the page.
                Assert.Matches(@"스킨 파일로 꾸민 화면 \(\d{4}년 \d\d월 \d\d일\)", page);
                Assert.DoesNotContain("{{", page);
                // The text box and button names are read from the rendered inputs, so the post
                // uses whatever names the page renders. If no input matches, Groups[1].Value is ""
                // and that empty key is posted.
                string text = Regex.Match(page, "<input type=\"text\" name=\"(\\w+)\"").Groups[1].Value;
                string button = Regex.Match(page, "<input type=\"submit\" name=\"(\\w+)\"").Groups[1].Value;
                page = Web.PostBack(browser, url, page,
                    new Dictionary<string, string> { { text, "<안녕>" }, { button, "텍스트박스 내용을 Label로 옮김" } });
                // The posted "<안녕>" must come back HTML-encoded inside the span styled DeepPink.
                Assert.Contains("<span style=\"color:DeepPink;\">&lt;안녕&gt;</span>", page);
            }
        }
    }
}
