/*
 * Drives the pages of the 015_CustomControls sample over HTTP and checks rendered markup, the
 * Events span, log files and validator messages. Most tests open a page with a client that
 * presents a desktop browser's user-agent, then chain postbacks. Each Post scrapes the current
 * page's inputs and selects into a form, overrides the named fields and sends it through
 * Web.PostBack; the page that comes back becomes the input for the next step. Small regex helpers
 * read results out of that HTML. The life-cycle test reads two server log files from an offset
 * recorded before the request, so only entries from that request count.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    public class CustomControlsTests
    {
        const string Part = Web.Samples + "015_CustomControls/";
        const string Controls = Part + "Default.aspx";

        /// <summary>A browser that the pages take for an uplevel one (client script).</summary>
        static HttpClient Browser()
        {
            // The added user-agent makes the pages treat the client as uplevel and emit
            // client-script markup; Web.Get without it receives plain markup, which the
            // Validators2 test relies on.
            HttpClient browser = Web.Browser();
            browser.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (X11; Linux x86_64; rv:120.0) Gecko/20100101 Firefox/120.0");
            return browser;
        }

        /// <summary>Posts the form back as a browser does: every field with its shown value, then the given name/value pairs.</summary>
        static string Post(HttpClient browser, string url, string page, params string[] fields)
        {
            // Later writes win in the dictionary, so the name/value pairs added after scraping
            // override scraped values. Submit and button inputs are skipped, so only a button
            // named in fields counts as clicked, just as a browser sends only the pressed one. A
            // missing value becomes "", and values are HTML-decoded because the markup encodes
            // them (for example &#39;).
            var form = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(page, "<input ([^>]*)>"))
            {
                string name = Attr(m.Value, "name"), type = Attr(m.Value, "type");
                if (name != null && type != "submit" && type != "button")
                    form[name] = WebUtility.HtmlDecode(Attr(m.Value, "value") ?? "");
            }
            // Only selects whose name attribute comes first in the tag are scraped. The selected
            // option must have "selected" directly after "<option "; when there is none, the first
            // value attribute inside the select is used, which is the first option's value, as a
            // browser would post.
            foreach (Match m in Regex.Matches(page, "<select name=\"([^\"]*)\"[^>]*>(.*?)</select>", RegexOptions.Singleline))
            {
                Match selected = Regex.Match(m.Groups[2].Value, "<option selected[^>]* value=\"([^\"]*)\"");
                form[m.Groups[1].Value] = (selected.Success ? selected : Regex.Match(m.Groups[2].Value, "value=\"([^\"]*)\"")).Groups[1].Value;
            }
            // fields alternates names and values; an odd count makes fields[i + 1] throw
            // IndexOutOfRangeException.
            for (int i = 0; i < fields.Length; i += 2)
                form[fields[i]] = fields[i + 1];
            return Web.PostBack(browser, url, page, form);
        }

        static string Attr(string tag, string name)
        {
            // Requiring whitespace before the name stops "name" from matching inside a longer
            // attribute name; only double-quoted values are found, and null means the attribute is
            // absent. The name is inserted into the pattern unescaped, so callers pass plain
            // words.
            Match m = Regex.Match(tag, "\\s" + name + "=\"([^\"]*)\"");
            return m.Success ? m.Groups[1].Value : null;
        }

        /// <summary>
        /// The lazy match stops at the first &lt;/span&gt;; when the span is missing, the failed
        /// match's group value is "".
        /// </summary>
        static string Events(string page) => Regex.Match(page, "<span id=\"Events\">(.*?)</span>").Groups[1].Value;

        /// <summary>
        /// Reads the number that follows "&lt;/select&gt; = " and precedes &lt;br&gt;, negative
        /// values included; for example "&lt;/select&gt; = -3&lt;br&gt;" gives "-3".
        /// </summary>
        static string Ex09Result(string page) => Regex.Match(page, "</select> = (-?\\d+)<br>").Groups[1].Value;

        /// <summary>
        /// Reads the number on a line that starts " = " and ends with two &lt;br&gt;, so it picks
        /// Ex14's result and not Ex09's.
        /// </summary>
        static string Ex14Result(string page) => Regex.Match(page, "\n = (-?\\d+)<br><br>").Groups[1].Value;

        [Fact]
        public void Controls_RenderTheirMarkup()
        {
            string page = Web.Get(Controls);
            Assert.Equal(2, Regex.Matches(page, "<h3>서버 컨트롤 만들기 시작!</h3>").Count); // ControlStart1, HelloControl
            Assert.Contains("<span onclick=\"alert(&#39;ControlStart2 Click!&#39;)\" title=\"이 링크는...?\" style=\"font-size:25;color:yellow;\">ControlStart2</span>", page);
            Assert.Contains("<span style=\"font-weight:bold;font-style:italic;font-size:Large;color:Blue;\">ControlStart3</span>", page);
            Assert.Contains("<span id=\"HelloWebControl\"></span>", page);
            Assert.Contains("<input name=\"ViewLifeCycle\" type=\"text\" /><input onclick=\"__doPostBack(&#39;ViewLifeCycle&#39;,&#39;&#39;)\" type=\"button\" value=\"Post Back\" />", page);
            Assert.Contains("<span id=\"WebControlStart1\">WebControl 시작!</span>", page);
            Assert.Contains("태그 앞에 출력!<span id=\"WebControlStart2\">태그 안에 출력!</span>태그 뒤에 출력!", page);
            Assert.Contains("<a href=\"http://www.sample-site.example\" id=\"WebControlStart3\">Sample Site</a>", page);
            Assert.Contains("<select onchange=\"alert(&#39;선택된 값 : &#39; + this.options[this.selectedIndex].value)\" id=\"WebControlStart4\">", page);
            Assert.Equal(5, Regex.Matches(page, "<option value=\"\\d\">\\s*\\d번째 항목").Count);
            Assert.Contains("\nWebCustomControl1<br>", page);
            Assert.Contains("<input name=\"Ex01\" type=\"text\" /><input onclick=\"__doPostBack(&#39;Ex01&#39;,&#39;&#39;)\" type=\"button\" value=\"Post Back\" />", page);
            Assert.Contains("<h3>Ex02_Control</h3><input name=\"Ex02\" id=\"Ex02\" type=\"text\" value=\"문자열\" /><input name=\"Ex02\" id=\"Ex02\" type=\"text\" value=\"문자열\"><input name=\"Ex02\" id=\"Ex02\" type=\"text\" value=\"문자열\" />", page);
            Assert.Matches("<div style=\"font-weight:bold;font-size:Small;color:Red;\">\\s*Ex05_Control\\s*</div>", page);
            Assert.Contains("<span id=\"Ex06\">WebControl 시작!</span>", page);
            // CRLF is turned into LF first, so the rendering-stage markers match whatever line
            // ending the server writes.
            Assert.Contains("[렌더링 시작]\n[여는 태그 시작]<span id=\"Ex07\">[여는 태그 끝]\n[내용 문자열]\n[닫는 태그 시작]</span>[닫는 태그 끝]\n[렌더링 끝]", page.Replace("\r\n", "\n"));
            Assert.Contains("<a href=\"http://www.samplesite.example\" id=\"Ex08\">Sample Site</a>", page);
        }

        /// <summary>
        /// FileShare.ReadWrite lets the file be read while the server still has it open for
        /// writing. Seeking to from skips everything logged before the request. Only the part after
        /// the last start marker is kept, and the word before each method marker is joined, giving
        /// for example "Ex01_Control OnInit LoadViewState ...". If no marker was written,
        /// LastIndexOf returns -1 and Substring throws, failing the test.
        /// </summary>
        static string LastBlock(string log, long from)
        {
            string added;
            using (var file = new FileStream(log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                file.Position = from;
                added = new StreamReader(file, Encoding.UTF8).ReadToEnd();
            }
            string block = added.Substring(added.LastIndexOf("컨트롤 처리 시작"));
            return string.Join(" ", Regex.Matches(block, "- (\\w+) 메소드").Cast<Match>().Select(m => m.Groups[1].Value));
        }

        [Fact]
        public void Ex01_And_ViewLifeCycle_LogEveryStageOfAPostBack()
        {
            string ex01Log = Path.Combine(Mail.WebDir, "C:", "Chap21_Ex01.log");
            string cycleLog = Path.Combine(Mail.WebDir, "C:", "Chap21_ControlLifeCycle.log");
            const string postBack = "LoadViewState LoadPostData OnLoad RaisePostDataChangedEvent RaisePostBackEvent OnPreRender SaveViewState RenderContents OnUnload";

            using (var browser = Browser())
            {
                string page = browser.GetStringAsync(Controls).Result;
                // Both offsets are taken after the first GET, so only entries written by the
                // following postback are read.
                long ex01From = new FileInfo(ex01Log).Length, cycleFrom = new FileInfo(cycleLog).Length;
                page = Post(browser, Controls, page, "Ex01", "abc", "__EVENTTARGET", "Ex01");
                Assert.Equal("Ex01_Control OnInit " + postBack, LastBlock(ex01Log, ex01From));
                // When the postback targets Ex01, ViewLifeCycle logs every stage except
                // RaisePostBackEvent; targeting ViewLifeCycle itself, as below, brings that stage
                // back.
                Assert.Equal("ViewLifeCycle OnInit " + postBack.Replace("RaisePostBackEvent ", ""), LastBlock(cycleLog, cycleFrom));

                // Only the cycle log's offset is refreshed, because the second postback checks
                // that log alone.
                cycleFrom = new FileInfo(cycleLog).Length;
                Post(browser, Controls, page, "__EVENTTARGET", "ViewLifeCycle");
                Assert.Equal("ViewLifeCycle OnInit " + postBack, LastBlock(cycleLog, cycleFrom));
            }
        }

        [Fact]
        public void Ex09_AddsAndSubtracts_ResultIsLostOnOtherPostBacks_Ex13RaisesClick()
        {
            using (var browser = Browser())
            {
                string page = browser.GetStringAsync(Controls).Result;
                // Ex09's children go by generated names: ctl00 and ctl01 are the operands and
                // ctl02 is the add button, posted with its caption; 3 + 4 gives 7.
                page = Post(browser, Controls, page, "Ex09$ctl00", "3", "Ex09$ctl01", "4", "Ex09$ctl02", "더하기");
                Assert.Equal("Ex09 AddCalculated : 7<br>", Events(page));
                Assert.Equal("7", Ex09Result(page));
                // ctl03 is the subtract button: 2 - 5 gives -3.
                page = Post(browser, Controls, page, "Ex09$ctl00", "2", "Ex09$ctl01", "5", "Ex09$ctl03", "빼기");
                Assert.Equal("Ex09 SubCalculated : -3<br>", Events(page));
                page = Post(browser, Controls, page, "Ex13", "IPostBackEventHandler 인터페이스 구현");
                Assert.Equal("Ex13 Click<br>", Events(page));
                // After a postback raised by another control, Ex09 shows 0, so its result does not
                // survive postbacks that are not its own.
                Assert.Equal("0", Ex09Result(page));
            }
        }

        [Fact]
        public void Ex14_AddsAndSubtracts_KeepsResultAndSelection()
        {
            using (var browser = Browser())
            {
                string page = browser.GetStringAsync(Controls).Result;
                // 6 in Ex14 and 2 in Ex14:sel2 with argument "add" give 8, and option 6 stays
                // selected in the returned page.
                page = Post(browser, Controls, page, "Ex14", "6", "Ex14:sel2", "2", "__EVENTTARGET", "Ex14", "__EVENTARGUMENT", "add");
                Assert.Equal("Ex14 AddCalculated : 8<br>", Events(page));
                Assert.Contains("<option selected value=\"6\">", page);
                // No fields are overridden, so both selections are scraped from the returned page;
                // "sub" gives 6 - 2 = 4, which shows that both selections were kept.
                page = Post(browser, Controls, page, "__EVENTTARGET", "Ex14", "__EVENTARGUMENT", "sub");
                Assert.Equal("Ex14 SubCalculated : 4<br>", Events(page));
                page = Post(browser, Controls, page, "Ex13", "IPostBackEventHandler 인터페이스 구현");
                // Unlike Ex09, Ex14 still shows 4 after Ex13's postback.
                Assert.Equal("4", Ex14Result(page));
            }
        }

        [Fact]
        public void Ex10_BubblesItemCommandAndIndexChanged()
        {
            using (var browser = Browser())
            {
                string page = browser.GetStringAsync(Controls).Result;
                // This child button is posted with its caption; its command bubbles up to Ex10,
                // which reports the command name and "2th".
                page = Post(browser, Controls, page, "Ex10$ctl00$ctl01", "FirstChild 2");
                Assert.Equal("Ex10 ItemCommand : FirstChild CommandOfFirstChild 2th<br>", Events(page));
                // Setting __EVENTTARGET to the dropdown posts it back the way an auto-postback
                // change would; the choice of 7 bubbles up as IndexChanged.
                page = Post(browser, Controls, page, "Ex10$ctl01$DDL3", "7", "__EVENTTARGET", "Ex10$ctl01$DDL3");
                Assert.Equal("Ex10 IndexChanged : SecondChild 7<br>", Events(page));
            }
        }

        [Fact]
        public void Ex11_Ex12_RaiseChangeEventsOnlyWhenTheValuesChange()
        {
            using (var browser = Browser())
            {
                string page = browser.GetStringAsync(Controls).Result;
                // All three values change in one post, and the three events are expected in
                // exactly this order in the Events span.
                page = Post(browser, Controls, page, "Ex11", "hello", "Ex12", "4", "Ex12:Input", "abc");
                Assert.Equal("Ex11 TextChanged : hello<br>Ex12 TextChanged : abc<br>Ex12 IndexChanged : 4<br>", Events(page));
                Assert.Contains("<input name=\"Ex11\" type=\"input\" value=\"hello\" id=\"Ex11\" />", page);
                Assert.Contains("<option selected value=\"4\">", page);
                Assert.Contains("<input name=\"Ex12:Input\" type=\"input\" value=\"abc\" />", page);

                // Ex11 and Ex12 are reposted with the values scraped from the page, so only
                // Ex12:Input changes and only its event fires.
                page = Post(browser, Controls, page, "Ex12:Input", "abcd");
                Assert.Equal("Ex12 TextChanged : abcd<br>", Events(page));
            }
        }

        [Fact]
        public void TemplatedControls_BindTheirTemplates_Select()
        {
            using (var browser = Browser())
            {
                string page = browser.GetStringAsync(Part + "Templates.aspx").Result;
                Assert.Contains("<h3>TemplatedControl1</h3>", page);
                Assert.Contains("1: TemplatedControl2<br><i>2: TemplatedControl2</i><br>3: TemplatedControl2<br>", page);
                Assert.Contains("TemplatedControl3 사과<br><i>TemplatedControl3 배</i><br>TemplatedControl3 포도<br>", page);
                Assert.Contains("<span id=\"TemplatedControl4\">TemplatedControl4 사과<br><i>TemplatedControl4 배</i><br>TemplatedControl4 포도<br></span>", page);
                Assert.Contains("<span id=\"TemplatedControl5\">TemplatedControl5 사과<br><i>TemplatedControl5 배</i><br>TemplatedControl5 포도<br></span>", page);
                Assert.Contains("<i>TemplatedControl6 배</i> <input type=\"submit\" name=\"TemplatedControl6$ctl01$Select\"", page);
                // Binding raises ItemCreated and then ItemDataBound for each item; index 1 is
                // created as an AlternatingItem.
                Assert.Equal("ItemCreated : 0 Item<br>ItemDataBound : 0 사과<br>ItemCreated : 1 AlternatingItem<br>ItemDataBound : 1 배<br>"
                    + "ItemCreated : 2 Item<br>ItemDataBound : 2 포도<br>", Events(page));

                // After a postback without binding, 3 has no items; 4 to 6 rebuild theirs from view state.
                page = Post(browser, Part + "Templates.aspx", page, "TemplatedControl6$ctl01$Select", "Select");
                Assert.Equal("ItemCreated : 0 Item<br>ItemCreated : 1 AlternatingItem<br>ItemCreated : 2 Item<br>"
                    + "ItemCommand : 1 Select<br>SelectedIndexChanged : 1<br>", Events(page));
                // Only markup from the form tag onward is searched, so any mention of the name
                // before the form does not count.
                Assert.DoesNotContain("TemplatedControl3", page.Substring(page.IndexOf("<form")));
                Assert.Contains("<span id=\"TemplatedControl4\">TemplatedControl4 사과<br><i>TemplatedControl4 배</i><br>TemplatedControl4 포도<br></span>", page);
                Assert.Contains("<span id=\"TemplatedControl5\">TemplatedControl5 사과<br>", page);
                Assert.Contains("<i>TemplatedControl6 배</i>", page);
            }
        }

        /// <summary>
        /// The six validator span ids; Failed tests each in this order for a span whose opening tag
        /// lacks visibility:hidden and joins the ids with spaces, giving "" when every message is
        /// hidden.
        /// </summary>
        static readonly string[] Validators = { "SimpleRequiredFieldValidator1", "SimpleRequiredFieldValidator2",
            "SimpleRegexValidator1", "SimpleRegexValidator2", "SimpleCustomValidator1", "SimpleCustomValidator2" };

        /// <summary>The validators whose message shows.</summary>
        static string Failed(string page) => string.Join(" ", Validators.Where(v =>
            Regex.IsMatch(page, "<span id=\"" + v + "\"(?![^>]*visibility:hidden)[^>]*>")));

        /// <summary>
        /// Each validator pair receives the same value, and the Check button is clicked by its
        /// caption. page is passed by ref, so the next call posts back from the page this one
        /// returned.
        /// </summary>
        static string Check(HttpClient browser, ref string page, string required, string regex, string custom)
        {
            page = Post(browser, Part + "Validation.aspx", page, "Required1", required, "Required2", required,
                "Regex1", regex, "Regex2", regex, "Custom1", custom, "Custom2", custom, "Check", "검사");
            return Failed(page);
        }

        [Fact]
        public void Validators_PassValidInput_FailInvalidAndEmptyInput()
        {
            using (var browser = Browser())
            {
                string page = browser.GetStringAsync(Part + "Validation.aspx").Result;
                // On a fresh page every message starts hidden.
                Assert.Equal("", Failed(page));
                Assert.Equal("", Check(browser, ref page, "a", "123", "abcd"));
                Assert.Equal("SimpleRegexValidator1 SimpleRegexValidator2 SimpleCustomValidator1 SimpleCustomValidator2",
                    Check(browser, ref page, "a", "12a", "abc"));
                Assert.Contains("<span id=\"SimpleRegexValidator1\" style=\"color:Red;\">SimpleRegexValidator1 : 숫자만 입력하세요</span>", page);
                // An empty field fails the required and custom checks; the regex ones let it pass.
                Assert.Equal("SimpleRequiredFieldValidator1 SimpleRequiredFieldValidator2 SimpleCustomValidator1 SimpleCustomValidator2",
                    Check(browser, ref page, "", "", ""));
                // Whitespace alone fails both required checks, "7" passes the regex checks, and
                // "abcd" passes the custom ones, while "abc" failed them in an earlier case.
                Assert.Equal("SimpleRequiredFieldValidator1 SimpleRequiredFieldValidator2", Check(browser, ref page, "   ", "7", "abcd"));
            }
        }

        [Fact]
        public void Validators2_SendTheirClientCheckToUplevelBrowsersOnly()
        {
            string page;
            using (var browser = Browser())
                page = browser.GetStringAsync(Part + "Validation.aspx").Result;
            // The uplevel client receives the client-side check as attributes on each span, but
            // only for the three validators numbered 2.
            Assert.Contains("<span id=\"SimpleRequiredFieldValidator2\" evaluationfunction=\"RequiredFieldValidatorEvaluateIsValid\" initialvalue=\"\"", page);
            Assert.Contains("<span id=\"SimpleRegexValidator2\" evaluationfunction=\"RegularExpressionValidatorEvaluateIsValid\" validationexpression=\"\\d+\"", page);
            Assert.Contains("<span id=\"SimpleCustomValidator2\" evaluationfunction=\"CustomValidatorEvaluateIsValid\" clientvalidationfunction=\"CheckLength\"", page);
            // The client script reads them as properties of the span.
            Assert.Contains("SimpleRegexValidator2.evaluationfunction = \"RegularExpressionValidatorEvaluateIsValid\";", page);
            Assert.Contains("SimpleRegexValidator2.validationexpression = \"\\\\d+\";", page);
            Assert.Contains("var Page_Validators =  new Array(document.getElementById ('SimpleRequiredFieldValidator2'), document.getElementById ('SimpleRegexValidator2'), document.getElementById ('SimpleCustomValidator2'));", page);

            // Web.Get does not add the user-agent, so none of the client-check attributes are
            // rendered.
            page = Web.Get(Part + "Validation.aspx");
            Assert.DoesNotContain("evaluationfunction", page);
        }

        [Fact]
        public void RegexValidator_RejectsABadExpressionWhenSet()
        {
            // The validator is built directly, with no page around it; setting an expression with
            // an unclosed group throws HttpException carrying the control's own message.
            var validator = new CustomControls.Validators.SimpleRegexValidator1();
            var error = Assert.Throws<System.Web.HttpException>(() => validator.ValidationExpression = "(\\d+");
            Assert.Equal("표현식이 잘못 되었습니다.", error.Message);
        }
    }
}
