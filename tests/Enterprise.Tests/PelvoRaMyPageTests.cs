/*
 * Exercises a member's personal pages. These are the day-plan popup and the calendar that marks
 * its days, short messages between members, and avatar items: chosen on the avatar page, drawn in
 * stacked layers and kept in the administrator's item list. Plan drives the popup for one day.
 * Layers reduces a page to "z-index image" pairs so that whole avatars compare as arrays, and
 * Encode builds the HTML form in which notes and messages are expected back. The two tests that
 * change the administrator's avatar data restore or delete it in finally blocks.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using Xunit;
using static Enterprise.Tests.PelvoRa;

namespace Enterprise.Tests
{
    /// <summary>PelvoRa my page, plans, short messages and avatars: MyPage/*, Avatar/*.</summary>
    public class PelvoRaMyPageTests
    {
        const string MyPage = "/DesktopDefault.aspx?pageid=70", Messages = "/DesktopDefault.aspx?pageid=71",
            AvatarPage = "/DesktopDefault.aspx?pageid=72", AdminList = "/Avatar/EditModules/AvatarAdminList.aspx";

        /// <summary>Opens the plan popup of a day and presses Save (with a note) or Delete (note null).</summary>
        static string Plan(Client member, DateTime day, string note)
        {
            // The popup takes the day as date and the month as identity, and it echoes identity
            // back into its opener script.
            member.Get("/MyPage/DailyPlanInput.aspx?date=" + day.ToString("yyyy-MM-dd") + "&identity=" + day.ToString("yyyy-MM"));
            // A null note sends only btnDelete and so removes the day's plan. Otherwise txtNote is
            // saved through btnSave.
            return member.Post(note == null ? new Dictionary<string, string> { ["btnDelete"] = "삭제" } : new Dictionary<string, string> { ["txtNote"] = note, ["btnSave"] = "저장" });
        }

        /// <summary>The avatar layers drawn by AvatarPlugIn: "z-index image" each.</summary>
        static string[] Layers(string body) => Regex.Matches(body, "z-index:(\\d+)'><img id=layerimgl1 src='([^']*)'")
            .Cast<Match>().Select(m => m.Groups[1].Value + " " + m.Groups[2].Value).ToArray();

        /// <summary>A quote in a postback link, as ASP.NET writes it there.</summary>
        const string Q = "(?:'|&#39;)";

        /// <summary>Text as the page shows it (HtmlEncode, lines with br).</summary>
        static string Encode(string text) => text.Replace("<", "&lt;").Replace(">", "&gt;").Replace("\n", "<br>");

        [Fact]
        public void MyPageMain_ShowsTheAvatarTodaysPlanMailCountsAndSpace()
        {
            var member = new Client().SignIn("member");
            // The note holds angle brackets and a line break, so all three of Encode's
            // replacements come into play.
            string note = "오늘 <" + Tag() + ">\n두 줄";
            Plan(member, DateTime.Today, note);

            member.Get(MyPage);
            Assert.Equal(HttpStatusCode.OK, member.Status);
            Assert.Contains("<b>회원</b>님의 마이페이지", member.Body);
            Assert.Contains("lblTodayPlan\">" + Encode(note) + "</span>", member.Body);
            // The member has chosen no items: the default avatar (category 1), in layers, links to the avatar page.
            Assert.Equal(new[] { "30 /Avatar/ImageSource/Pos30/item1.gif", "41 /Avatar/ImageSource/Pos40/item1.gif",
                "50 /Avatar/ImageSource/Pos60/item1.gif", "51 /Avatar/ImageSource/Pos50/item1.gif" }, Layers(member.Body));
            Assert.Contains("onclick=\"window.location.href=&#39;" + AvatarPage + "&#39;\"", member.Body);
            // Mail counts of the three boxes and the space, from the webmail data (20 MB: MailLimitSize).
            Assert.Equal(3, Regex.Matches(member.Body, "안 읽은 메일 \\d+ / 전체 \\d+").Count);
            // The used and free space vary with the mailbox contents, so only their sum is
            // checked: 20 MB is 20 × 1024 = 20480 KB.
            Match space = Regex.Match(member.Body, "사용 (\\d+)KB<br>남음 (\\d+)KB<br>전체 20480KB");
            Assert.Equal(20480, int.Parse(space.Groups[1].Value) + int.Parse(space.Groups[2].Value));
            Assert.Contains("새 메세지 ", member.Body);
        }

        [Fact]
        public void PlanCalendar_MarksDaysWithPlans_AndTurnsToTheNextMonth()
        {
            var member = new Client().SignIn("member");
            // The first two days of this month always fall on the calendar shown for today.
            DateTime first = new DateTime(DateTime.Today.Year, DateTime.Today.Month, 1), second = first.AddDays(1);
            string note = "달력 " + Tag();
            Plan(member, first, note);
            // Deleting the second day's plan clears anything a previous run left there, so that
            // day shows the no-plan text.
            Plan(member, second, null);

            member.Get(MyPage);
            // A day with a plan gets class planExist and opens the popup for its own date.
            Assert.Matches("<td class=\"planExist\"[^>]*OpenDailyPlanInut\\(&#39;" + first.ToString("yyyy-MM-dd") + "&#39;\\)", member.Body);
            // Each day has a hidden div keyed by MMdd, holding the date, two breaks and the note.
            Assert.Contains("id=\"hidden_div_" + first.ToString("MMdd") + "\" style=\"display:none\">" + first.ToString("yyyy-MM-dd") + "<br><br>" + note + "</div>", member.Body);
            Assert.Contains("id=\"hidden_div_" + second.ToString("MMdd") + "\" style=\"display:none\">일정 없음</div>", member.Body);
            // The hidden field holds the month shown, as yyyy-MM.
            Assert.Contains("value=\"" + first.ToString("yyyy-MM") + "\"", member.Body);

            // The calendar's next-month link posts back; the page keeps its bound values.
            member.PostBack(member.Link("calDailyPlan", 1), Regex.Matches(member.Body, "calDailyPlan(?:&#39;|'),(?:&#39;|')(V\\d+)")[1].Groups[1].Value);
            // After the postback the hidden month has moved on by one.
            Assert.Contains("value=\"" + first.AddMonths(1).ToString("yyyy-MM") + "\"", member.Body);
            Assert.Contains("<b>회원</b>님의 마이페이지", member.Body);
        }

        [Fact]
        public void PlanPopup_AddsChangesAndDeletesADaysPlan()
        {
            var member = new Client().SignIn("member");
            // Forty days ahead always lands in a later month, away from today and from this
            // month's first two days used by the other tests.
            DateTime day = DateTime.Today.AddDays(40);
            // Deleting first clears any plan left from a previous run.
            Plan(member, day, null);

            // With no plan yet, the popup shows the date in the yyyy년 MM월 dd일 pattern and no
            // delete button.
            member.Get("/MyPage/DailyPlanInput.aspx?date=" + day.ToString("yyyy-MM-dd") + "&identity=x");
            Assert.Contains(day.ToString("yyyy년 MM월 dd일"), member.Body);
            Assert.DoesNotContain("btnDelete", member.Body);

            // The double quotes in the note come back as &quot; inside the opener script's string.
            Plan(member, day, "첫 \"계획\"");
            // openerIdentity is the month sent by Plan as identity, not the x used above.
            Assert.Contains("openerIdentity = \"" + day.ToString("yyyy-MM") + "\";", member.Body);
            Assert.Contains("dailyPlanNote =\"" + day.ToString("yyyy-MM-dd") + "<br><br>첫 &quot;계획&quot;\";", member.Body);
            Assert.Contains("SetOpener(true);", member.Body);

            // Saving again on the same day changes the plan, as the reloaded textarea shows.
            Plan(member, day, "바꾼 계획");
            Assert.Contains(">바꾼 계획</textarea>", member.Get("/MyPage/DailyPlanInput.aspx?date=" + day.ToString("yyyy-MM-dd") + "&identity=x"));
            Assert.Contains("name=\"btnDelete\"", member.Body);

            member.Post(new Dictionary<string, string> { ["btnDelete"] = "삭제" });
            // After a delete the script names the day by MMdd and calls SetOpener(false). Carriage
            // returns are dropped so the match holds with either line ending.
            Assert.Contains("destObjKey = \"" + day.ToString("MMdd") + "\";\n\tSetOpener(false);", member.Body.Replace("\r", ""));
            // A second delete finds no row (DeleteDate gives 0): the opener is left alone.
            member.Post(new Dictionary<string, string> { ["btnDelete"] = "삭제" });
            Assert.DoesNotContain("SetOpener(false);", member.Body);
        }

        [Fact]
        public void ShortMessages_AreSentToAKnownIdListedReadAndDeleted()
        {
            string text = "안녕하세요 <" + Tag() + ">\n둘째 줄";
            var member = new Client().SignIn("member");
            // to=admin prefills the recipient box.
            member.Get(Messages + "&to=admin");
            Assert.Contains("value=\"admin\"", member.Body);
            Assert.Contains("<option value=\"\">주소록</option>", member.Body);
            // No recipient is posted, so the message goes to the prefilled admin, as the admin's
            // list below confirms.
            member.Post(new Dictionary<string, string> { [member.Name("txtMessage")] = text, [member.Name("btnSend")] = "보내기" });
            Assert.Equal(HttpStatusCode.OK, member.Status);

            // An ID built from part of a tag matches no member. The answer is an alert and
            // history.back script instead of a page.
            member.Post(new Dictionary<string, string> { [member.Name("txtReciveUserID")] = "nobody" + Tag().Substring(0, 4),
                [member.Name("txtMessage")] = "x", [member.Name("btnSend")] = "보내기" });
            Assert.StartsWith("<script language=\"javascript\">\n<!--\nalert('존제하지 안는 ID입니다.');\nhistory.back();", member.Body);

            var admin = new Client().SignIn("admin");
            admin.Get(Messages);
            string encoded = Encode(text);
            Assert.Contains(encoded + "</span>", admin.Body);
            // Clicking the sender's ID copies it into the recipient box.
            Assert.Matches("onclick=\"document.getElementById\\(&#39;[^&]*txtReciveUserID&#39;\\).value=&#39;member&#39;\"[^>]*>member</span> \\(<span[^>]*>회원</span>\\)", admin.Body);
            Assert.Contains("?pageid=62&amp;mode=send&amp;to=%ed%9a%8c%ec%9b%90+%3cmember%40127.0.0.1%3e\"", admin.Body);
            // My page now reports at least one new message.
            Assert.Matches("새 메세지 [1-9]", admin.Get(MyPage));

            admin.Get(Messages);
            int at = admin.Body.IndexOf(encoded);
            // The arithmetic takes two lnkbtnDelete mentions per row, both ahead of the row's
            // text. Four mentions before the message give 4 / 2 - 1 = 1, the second row.
            int n = Regex.Matches(admin.Body.Substring(0, at), "lnkbtnDelete").Count / 2 - 1;
            admin.PostBack(admin.Link("lnkbtnDelete", n));
            Assert.Equal(HttpStatusCode.OK, admin.Status);
            Assert.DoesNotContain(encoded, admin.Body);
        }

        [Fact]
        public void MessageList_PagesTenAtATime()
        {
            string tag = Tag();
            var member = new Client().SignIn("member");
            member.Get(Messages);
            // Eleven messages to oneself fill a page of ten, with one more left over.
            for (int i = 1; i <= 11; i++)
                member.Post(new Dictionary<string, string> { [member.Name("txtReciveUserID")] = "member", [member.Name("txtMessage")] = tag + " " + i, [member.Name("btnSend")] = "보내기" });
            member.Get(Messages);
            Assert.Contains(tag + " 11<", member.Body);
            // The oldest message is not on the first page. The < after the number keeps " 1" from
            // matching " 10" or " 11".
            Assert.DoesNotContain(tag + " 1<", member.Body);
            // The pager's > link is followed to the next page, where message 11 no longer shows.
            member.PostBack(Regex.Match(member.Body, "__doPostBack\\(&#39;([^&]*pgrskngrdMessageList[^&]*)&#39;,&#39;&#39;\\)\">&gt;").Groups[1].Value);
            Assert.DoesNotContain(tag + " 11<", member.Body);
        }

        [Fact]
        public void AvatarItems_AreChosenAndSaved_AndDrawnOnMyPage()
        {
            // The administrator's own items (db/PelvoRa.sql) are picked on the avatar page; the member has none, so
            // the default ones are.
            var admin = new Client().SignIn("admin");
            admin.Get(AvatarPage);
            Assert.Contains("new Array(1, 2, 3, 4)", admin.Body);
            Assert.Contains("objPosition = new Position(30,'몸',true);", admin.Body);
            Assert.Contains("objPosition.aDependedPosition[objPosition.aDependedPosition.length] = 9;", admin.Body);
            Assert.Contains("objPosition.AddAction('pick','remove',false,70);", admin.Body);
            Assert.Contains("objItem = new AvatarItem(8,40,200);", admin.Body);
            Assert.Contains("objItem.AddImagesInfo(25,'/Avatar/ImageSource/Pos10/item1.gif');", admin.Body);
            // The admin's stored items 1, 8, 5, 6 and 9 are picked in that order when the page
            // loads, and item 7 is offered as a link.
            Assert.Contains("PickItem(1);\n\tPickItem(8);\n\tPickItem(5);\n\tPickItem(6);\n\tPickItem(9);", admin.Body.Replace("\r", ""));
            Assert.Contains("href=\"javascript:PickItem(7)\"", admin.Body);
            // A member with no items gets DefaultItems() instead.
            Assert.Contains("DefaultItems();", new Client().SignIn("member").Get(AvatarPage));

            try
            {
                // hiddenSelectedItems carries the chosen item numbers separated by semicolons.
                // Here 7 takes the place of 5 and 6.
                admin.Post(new Dictionary<string, string> { [admin.Name("hiddenSelectedItems")] = "1;8;7;9", ["__EVENTTARGET"] = admin.Link("lnkbtnSave") });
                Assert.Equal(MyPage, admin.Location);
                admin.Get(MyPage);
                Assert.Equal(new[] { "25 /Avatar/ImageSource/Pos10/item1.gif", "30 /Avatar/ImageSource/Pos30/item1.gif",
                    "41 /Avatar/ImageSource/Pos40/item2.gif", "71 /Avatar/ImageSource/Pos70/item1.gif", "82 /Avatar/ImageSource/Pos80/item1.gif" }, Layers(admin.Body));
            }
            finally
            {
                admin.Get(AvatarPage);
                // The finally block saves back 1;8;5;6;9, the set the page picked for the admin
                // before.
                admin.Post(new Dictionary<string, string> { [admin.Name("hiddenSelectedItems")] = "1;8;5;6;9", ["__EVENTTARGET"] = admin.Link("lnkbtnSave") });
            }
        }

        [Fact]
        public void Avatar_IsDrawnInLayersWithItsExpression()
        {
            // A lecture post written with the avatar and the expression 슬픔 (2) shows the writer's avatar (the member's
            // default one) with the expression's layer over the face.
            string subject = "아바타 " + Tag();
            var member = new Client().SignIn("member");
            member.Get("/DesktopDefault.aspx?pageid=13&TableId=1");
            Assert.Contains(">슬픔</label>", member.Body);
            // chkboxUseAvatar attaches the writer's avatar to the post, and rdobtnlstAvatarExp
            // picks expression 2.
            member.Post(new Dictionary<string, string> { [member.Name("txtSubject")] = subject, [member.Name("txtContent")] = "표정",
                [member.Name("chkboxUseAvatar")] = "on", [member.Name("rdobtnlstAvatarExp")] = "2", [member.Name("btnWrite")] = "글쓰기" });
            Match post = Regex.Match(member.Get("/DesktopDefault.aspx?pageid=11&firstAcc=true"), "(group0=\\d+:\\d+)'>" + subject + "<");

            member.Get("/DesktopDefault.aspx?pageid=12&TableId=1&page=0&" + post.Groups[1].Value);
            // The member's four default layers come first, and the expression image is added last
            // at z-index 35.
            Assert.Equal(new[] { "30 /Avatar/ImageSource/Pos30/item1.gif", "41 /Avatar/ImageSource/Pos40/item1.gif",
                "50 /Avatar/ImageSource/Pos60/item1.gif", "51 /Avatar/ImageSource/Pos50/item1.gif",
                "35 /Avatar/ImageSource/Expression/exp2.gif" }, Layers(member.Body));
        }

        [Fact]
        public void Administrator_ListsAddsEditsAndDeletesAvatarItems()
        {
            string name = "모자 " + Tag();
            // The uploaded bytes are those of an existing item image in the source tree.
            byte[] gif = File.ReadAllBytes(Src("/Avatar/ImageSource/Pos80/item1.gif"));
            var admin = new Client().SignIn("admin");
            admin.Get(AdminList);
            // The first grid row is the default body item, with its edit link and thumbnail.
            Assert.Contains("href=\"javascript:__doPostBack('datgrdAvatar$ctl02$lnkbtnEdit','')\"><img src='/Avatar/ImageSource/Pos30/item1.gif'", admin.Body);
            Assert.Contains("기본 몸 (위치 30, 분류 1, 0원)", admin.Body);

            // Add: the new item at 머리장식 (80), depending on 머리 (40), front image at layer 3, back image at layer 2.
            admin.Get("/Avatar/EditModules/WriteItem.aspx");
            Assert.Equal(HttpStatusCode.OK, admin.Status);   // opened without a referrer, as from a bookmark
            // The form is opened again with AdminList as the referrer before it is posted.
            admin.Get("/Avatar/EditModules/WriteItem.aspx", AdminList);
            Assert.Contains("enctype=\"multipart/form-data\"", admin.Body);
            // txtCost is left empty, which the list shows as 0원. chkboxlstDependPosition$1 is the
            // box with value 40.
            admin.Post(new Dictionary<string, string> { ["txtItemName"] = name, ["drpdnlstPosition"] = "80", ["drpdnlstCategory"] = "4",
                ["txtCost"] = "", ["txtThumbnailImage"] = "/Avatar/ImageSource/Pos80/item1.gif", ["rdobtnlstSex"] = "2",
                ["rdobtnlstFrontLayerPos"] = "3", ["rdobtnlstBackLayerPos"] = "2", ["chkboxlstDependPosition$1"] = "40",
                ["__EVENTTARGET"] = "lnkbtnUpdate" }, new Dictionary<string, (string, byte[])> { ["fileFrontImage"] = ("upload.gif", gif), ["fileBackImage"] = ("upload.gif", gif) });
            Assert.Equal(AdminList, admin.Location);

            // The list's last page holds the new item with its two images.
            admin.Get(AdminList);
            // The pager link may be written with ' or &#39; quotes, hence Q. The loop follows >
            // until the last page, which has no such link.
            Regex next = new Regex("__doPostBack\\(" + Q + "(datgrdAvatar\\$[^&']*)" + Q + "," + Q + Q + "\\)\">&gt;</a>");
            while (next.IsMatch(admin.Body))
                admin.PostBack(next.Match(admin.Body).Groups[1].Value);
            // The match runs from the row's ID cell to the item's text, and the negative lookahead
            // keeps it from crossing another row's ID cell.
            Match row = Regex.Match(admin.Body, "<td>(\\d+)</td><td>((?:(?!<td>\\d+</td>).)*?)" + name + " \\(위치 80, 분류 4, 0원\\)", RegexOptions.Singleline);
            string id = row.Groups[1].Value;
            // Of the two images in the row, the one with alt 83 is the front image and the one
            // with alt 22 is the back image, as the next lines pair them.
            MatchCollection images = Regex.Matches(row.Groups[2].Value, "src='(/Avatar/ImageSource/Pos(?:80|10)/item\\d+\\.gif)' border=\"0\" alt='(\\d+)'");
            Assert.Equal(new[] { "83", "22" }, images.Cast<Match>().Select(m => m.Groups[2].Value).OrderByDescending(s => s));
            string front = images.Cast<Match>().Single(m => m.Groups[2].Value == "83").Groups[1].Value;
            string back = images.Cast<Match>().Single(m => m.Groups[2].Value == "22").Groups[1].Value;
            // Both uploads are stored as files at the paths the list shows.
            Assert.True(File.Exists(Src(front)) && File.Exists(Src(back)));

            try
            {
                // Edit: the row's fields come filled in; the name, cost and front image change, the back one stays.
                admin.PostBack(Regex.Match(admin.Body, "<td>" + id + "</td><td>.*?__doPostBack\\('([^']*lnkbtnEdit)'", RegexOptions.Singleline).Groups[1].Value);
                Assert.Contains("value=\"" + name + "\"", admin.Body);
                Assert.Matches("<option selected=\"selected\" value=\"80\">", admin.Body);
                Assert.Matches("rdobtnlstFrontLayerPos\" value=\"3\" checked=\"checked\"", admin.Body);
                Assert.Matches("rdobtnlstBackLayerPos\" value=\"2\" checked=\"checked\"", admin.Body);
                Assert.Matches("rdobtnlstSex\" value=\"2\" checked=\"checked\"", admin.Body);
                // The check box may render checked before or after its value, so both orders are
                // accepted.
                Assert.Matches("chkboxlstDependPosition\\$1\" checked=\"checked\" value=\"40\"|chkboxlstDependPosition\\$1\" value=\"40\" checked=\"checked\"", admin.Body);
                // chkboxFrontUpdate replaces the front image. The new file is the GIF plus one
                // zero byte, so the stored file grows to gif.Length + 1 while keeping its path.
                admin.Post(new Dictionary<string, string> { [admin.Name("txtItemName")] = name + "!", [admin.Name("txtCost")] = "70",
                    [admin.Name("chkboxFrontUpdate")] = "on", ["__EVENTTARGET"] = admin.Link("lnkbtnUpdate") },
                    new Dictionary<string, (string, byte[])> { ["fileFrontImage"] = ("upload.gif", gif.Concat(new byte[] { 0 }).ToArray()) });
                Assert.Contains(name + "! (위치 80, 분류 4, 70원)", admin.Body);
                Assert.Equal(gif.Length + 1, new FileInfo(Src(front)).Length);
                // The back image stays under the same path and alt.
                Assert.Matches("src='" + back + "' border=\"0\" alt='22'", admin.Body);
            }
            finally
            {
                // Delete: the row and both image files go.
                admin.PostBack(Regex.Match(admin.Body, "<td>" + id + "</td><td>.*?__doPostBack\\(" + Q + "(datgrdAvatar\\$ctl\\d+\\$ctl\\d+)" + Q, RegexOptions.Singleline).Groups[1].Value);
            }
            // After the delete postback, neither the item's row nor either image file remains.
            Assert.DoesNotContain(name, admin.Body);
            Assert.False(File.Exists(Src(front)) || File.Exists(Src(back)));
        }
    }
}
