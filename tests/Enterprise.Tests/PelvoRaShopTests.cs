/*
 * Drives the shop pages, badge set-up modules and shop admin forms over HTTP as a guest, the
 * seeded member or the administrator, and checks the returned HTML, served image files and cart
 * rows in the database. Products pulls product ids out of one DataList's markup, Picture builds
 * black images to upload, GifWidth reads the width of a composed badge, and Cart reads a cart
 * straight from the ShopCart tables. Several tests rely on seeded data (products 1-10, option
 * values 1-5, index category 1 holding nine products). Tests that create products, option values
 * or overlays name them with a letter plus Tag(), then look them up by that name.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;
using static Enterprise.Tests.PelvoRa;

namespace Enterprise.Tests
{
    /// <summary>PelvoRa shop: the Shop modules on the 쇼핑 pages (50-53), the badge set-up modules (81, 82), Shop/Admin.</summary>
    public class PelvoRaShopTests
    {
        /// <summary>
        /// List and Detail end in "=", so an index category id or product id is appended directly,
        /// e.g. List + "1&amp;page=1" asks for the second page of index 1.
        /// </summary>
        const string Main = "/DesktopDefault.aspx?pageid=50", List = "/DesktopDefault.aspx?pageid=51&indexId=";
        /// <summary>
        /// Manage is also passed as the second argument of Get when WriteProduct is opened, which
        /// plays the page the form was reached from; the bookmark case in
        /// WriteProduct_RefusesABadPriceOrWeightAndAnImageThatIsNoJpeg leaves it out.
        /// </summary>
        const string Detail = "/DesktopDefault.aspx?pageid=52&prodId=", Manage = "/Shop/Admin/ShopProductManage.aspx";

        /// <summary>The products a DataList of the page links to, in order.</summary>
        static string[] Products(string body, string list) =>
            Regex.Matches(Regex.Match(body, list + ".*?</table>", RegexOptions.Singleline).Value, "prodId=(\\d+)'").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();

        /// <summary>A black square image.</summary>
        static byte[] Picture(int size, ImageFormat format)
        {
            // The size is used for both sides, so Picture(75, ...) gives a 75x75 image, the width
            // the shop uses for small product images, and 150 the middle one.
            using (var bitmap = new Bitmap(size, size))
            using (var stream = new MemoryStream())
            {
                // Clearing fills every pixel with opaque black, and the Graphics is disposed
                // before Save, so the drawing is finished when the bitmap is encoded.
                using (Graphics graphics = Graphics.FromImage(bitmap)) graphics.Clear(Color.Black);
                // Encodes in the format asked for; a JPEG saved under a .gif name is how the
                // upload test checks that the file name, not only the bytes, decides acceptance.
                bitmap.Save(stream, format);
                // ToArray copies the whole buffer whatever the stream position is, so no rewind is
                // needed after Save.
                return stream.ToArray();
            }
        }

        /// <summary>
        /// Asserts the GIF signature first ("GIF8" matches both GIF87a and GIF89a), so a JPEG or an
        /// error page fails here with a clear message instead of in the decoder.
        /// </summary>
        static int GifWidth(byte[] bytes)
        {
            Assert.Equal("GIF8", Encoding.ASCII.GetString(bytes, 0, 4));
            // The Bitmap is built over the byte array and only its Width is read; composed
            // previews are expected at 300, 150 and 75 pixels.
            using (var bitmap = new Bitmap(new MemoryStream(bytes))) return bitmap.Width;
        }

        /// <summary>The cart rows of <paramref name="cartId"/>: "product x quantity: option values".</summary>
        static string[] Cart(string cartId)
        {
            // Each row reads like "1 x2: 3,5": product 1, quantity 2, chosen option values 3 and 5
            // in ascending id order.
            var rows = new List<string>();
            using (var cn = new SqlConnection("Server=127.0.0.1;Database=PelvoRa;User ID=sa;Password=;"))
            {
                cn.Open();
                // LEFT JOIN keeps a cart line without options (it shows as "10 x1: "), grouping by
                // c.ID keeps two lines of the same product apart, and ORDER BY c.ID gives
                // insertion order, so Last() is the newest line.
                var cmd = new SqlCommand("SELECT c.ProductID, c.Quantity, GROUP_CONCAT(o.OptionID ORDER BY o.OptionID) FROM ShopCart c " +
                    "LEFT JOIN ShopCartOptions o ON o.ShopCartID = c.ID WHERE c.CartID = @CartID GROUP BY c.ID, c.ProductID, c.Quantity ORDER BY c.ID", cn);
                // A guest's cart id is the GUID from the Shop_CartID cookie; a signed-in member's
                // cart id is the user id, e.g. "member".
                cmd.Parameters.AddWithValue("@CartID", cartId);
                using (SqlDataReader dr = cmd.ExecuteReader())
                    while (dr.Read()) rows.Add(dr[0] + " x" + dr[1] + ": " + dr[2]);
            }
            return rows.ToArray();
        }

        /// <summary>
        /// Product ids come from seeded data; composed badge files are named ProdImgS_ plus the
        /// five-digit product id, the badge letter (B best, R recommended, S sale) and an 18-digit
        /// number.
        /// </summary>
        [Fact]
        public void ShopMain_ShowsTheBestAndRecommendedProductsWithTheirComposedBadges()
        {
            var guest = new Client();
            string body = guest.Get(Main);
            Assert.Equal(new[] { "2", "6", "10" }, Products(body, "datlstBestProd"));
            Assert.Equal(new[] { "3", "4", "8" }, Products(body, "datlstRecomProd"));
            // Product 10 is a best product, so its small image is the composed best badge rather
            // than a plain jpg.
            Assert.Matches("src='/Shop/Images/Products/ProdImgS_00010B\\d{18}\\.gif'", body);
            // The recommended badge of product 3 is fetched as a file; its width of 75 shows the
            // small size was composed.
            string badge = Regex.Match(body, "/Shop/Images/Products/ProdImgS_00003R\\d{18}\\.gif").Value;
            guest.Get(badge);
            // The badge is read from the bytes the anonymous guest received, so this also checks
            // the badge file is served without sign-in.
            Assert.Equal(75, GifWidth(guest.Bytes));
        }

        /// <summary>
        /// Top categories render as script links that open their sub-category block, each
        /// sub-category as a direct list link with its indexId; the script counter equals the
        /// number of top categories, two in the seed data.
        /// </summary>
        [Fact]
        public void CategoryMenu_ListsTheTopCategoriesWithLinksToTheirSubCategories()
        {
            string body = new Client().Get(Main);
            Assert.Contains("<a href=\"javascript:ShowCategoryIndex(2)\"><b>시계</b></a>", body);
            Assert.Contains("<a href='/DesktopDefault.aspx?pageid=51&indexId=2'>목걸이</a>", body);
            Assert.Contains("<a href='/DesktopDefault.aspx?pageid=51&indexId=5'>여성 시계</a>", body);
            Assert.Contains("topCategoryMenuCount = 2;", body);
        }

        /// <summary>
        /// Index 1 holds nine products listed newest id first: eight on page 0 (9 down to 2) and
        /// product 1 alone on page 1.
        /// </summary>
        [Fact]
        public void ProductList_ShowsEightProductsAPageWithTheirBadgesOrPlainImages()
        {
            var guest = new Client();
            string page = guest.Get(List + "1");
            Assert.Equal(new[] { "9", "8", "7", "6", "5", "4", "3", "2" }, Products(page, "datlstProducts"));
            // The pager shows the current page bold in brackets and links the others with a
            // zero-based page value, so "2" links to page=1.
            Assert.Contains("<b>[1]</b>[<a href=\"/DesktopDefault.aspx?pageid=51&amp;indexId=1&amp;page=1\">2</a>]", page);
            // Product 5 is on sale, so its small image is the sale-badge composition; product 7
            // has no badge and keeps its plain uploaded jpg.
            Assert.Matches("ProdImgS_00005S\\d{18}\\.gif", page);
            Assert.Contains("src='/Shop/Images/Products/ProdImgS_00007.jpg'", page);

            page = guest.Get(List + "1&page=1");
            Assert.Equal(new[] { "1" }, Products(page, "datlstProducts"));
            Assert.Contains("[<a href=\"/DesktopDefault.aspx?pageid=51&amp;indexId=1&amp;page=0\">1</a>]<b>[2]</b>", page);
            // An index category without products gives an empty list rather than an error.
            Assert.Empty(Products(guest.Get(List + "4"), "datlstProducts"));
        }

        /// <summary>
        /// Product 1 has two options: ring size with values 1-3 and packaging starting at value 4;
        /// the quantity list has 20 entries.
        /// </summary>
        [Fact]
        public void ProductDetail_ShowsTheProductWithOneListOfValuesPerOption()
        {
            string body = new Client().Get(Detail + "1");
            Assert.Contains("lblName\">솔리테어 반지</span>", body);
            Assert.Contains("lblPrice\">350000</span>원", body);
            Assert.Matches("src=\"/Shop/Images/Products/ProdImgM_00001S\\d{18}\\.gif\"", body);
            Assert.Matches("반지 호수 <select[^>]*>\\s*<option value=\"1\">9호</option>\\s*<option value=\"2\">11호</option>\\s*<option value=\"3\">13호</option>", body);
            Assert.Matches("포장 <select[^>]*>\\s*<option value=\"4\">기본 포장</option>", body);
            Assert.Equal(20, Regex.Matches(body, "<option[^>]*>\\d+개</option>").Count);
        }

        /// <summary>
        /// The review popup receives the product name in its query, shows it with the signed-in
        /// user's name, and its script hands the text to the opener page.
        /// </summary>
        [Fact]
        public void Review_WrittenInThePopup_IsAddedToTheProduct()
        {
            var member = new Client().SignIn("member");
            // EscapeDataString keeps the Korean name and its space intact in the query string.
            member.Get("/Shop/ShopReviewWrite.aspx?prodName=" + Uri.EscapeDataString("진주 반지"));
            Assert.Contains("lblProductName\">진주 반지</span>", member.Body);
            Assert.Contains("lblUserName\">회원</span>", member.Body);
            Assert.Contains("opener.AddNewReview(", member.Body);

            member.Get(Detail + "3");
            Assert.Contains("href=\"javascript:OpenReviewWrite(&#39;진주 반지&#39;)\"", member.Body);
            // AddNewReview puts the text into hiddenNewReview and posts back lnkbtnWriteReview.
            string target = Regex.Match(member.Body, "__doPostBack\\('([^']*lnkbtnWriteReview)'").Groups[1].Value;
            // The "<good>" part checks that the review list HTML-encodes what was written, as
            // asserted below with WebUtility.HtmlEncode.
            string review = "r" + Tag() + " <good>";
            // Posts the hidden field and event target the way AddNewReview would after the popup
            // closes.
            member.Post(new Dictionary<string, string> { [member.Name("hiddenNewReview")] = review, ["__EVENTTARGET"] = target });
            Assert.Contains("<td>회원</td><td>" + WebUtility.HtmlEncode(review) + "</td>", member.Body);
        }

        [Fact]
        public void AddToCart_StoresTheItemWithItsOptions_AndTheCartPageSaysItIsNotReady()
        {
            var guest = new Client();
            guest.Get(Detail + "1");
            // Picks value 3 in the first option list and 5 in the second with quantity 2; an image
            // button posts as name.x and name.y coordinates, so both are sent to count as its
            // click.
            guest.Post(new Dictionary<string, string> { [guest.Name("drpdnOptionDefList", 0)] = "3", [guest.Name("drpdnOptionDefList", 1)] = "5",
                [guest.Name("drpdnlstQuantity")] = "2", [guest.Name("imgbtnAddShoppingCart") + ".x"] = "5", [guest.Name("imgbtnAddShoppingCart") + ".y"] = "5" });
            // Adding redirects to page 53, the cart page, which is why the configuration test
            // skips that page.
            Assert.Equal("/DesktopDefault.aspx?pageid=53", guest.Location);
            // A guest's cart is named by the GUID of the Shop_CartID cookie.
            string cartId = guest.Cookies.GetCookies(new Uri(Web.PelvoRa))["Shop_CartID"].Value;
            // Exactly one line is expected because a new guest gets a new cart GUID.
            Assert.Equal(new[] { "1 x2: 3,5" }, Cart(cartId));
            guest.Get(guest.Location);
            // The cart page answers only a script that alerts and goes back, with no page markup
            // around it.
            Assert.StartsWith("<script language=\"javascript\">\n<!--\nalert('아직 준비중 입니다.", guest.Body);
            Assert.Contains("history.back();", guest.Body);

            // Without choosing anything the member adds quantity 1 with the first packaging value
            // (4); Last() is used because the member's cart keeps lines from earlier runs.
            var member = new Client().SignIn("member");
            member.Get(Detail + "10");
            member.Click("imgbtnAddShoppingCart", 5, 5);
            Assert.Equal("10 x1: 4", Cart("member").Last());
        }

        /// <summary>
        /// Runs the whole product life cycle: create with three images, check the shop and the
        /// served file, edit with a refused and an accepted price, then delete and check the images
        /// are gone.
        /// </summary>
        [Fact]
        public void Administrator_AddsAProductWithItsImages_EditsAndDeletesIt()
        {
            var admin = new Client().SignIn("admin");
            admin.Get("/Shop/Admin/ShopAdminMain.aspx");
            Assert.Contains("href=\"ShopProductManage.aspx\">제품 관리</a>", admin.Body);
            admin.Get(Manage);
            // Both category lists post back on change; the write link only appears with both
            // chosen and carries their ids.
            admin.Post(new Dictionary<string, string> { ["drpdnlstTopCategory"] = "1", ["__EVENTTARGET"] = "drpdnlstTopCategory" });
            admin.Post(new Dictionary<string, string> { ["drpdnlstIndexCategory"] = "3", ["__EVENTTARGET"] = "drpdnlstIndexCategory" });
            // HtmlDecode turns the "&amp;" of the href back into "&" so the link can be compared
            // and requested.
            string write = WebUtility.HtmlDecode(Regex.Match(admin.Body, "href=\"(WriteProduct.aspx[^\"]*)\"").Groups[1].Value);
            Assert.Equal("WriteProduct.aspx?bypass=true&indexId=3&topId=1", write);

            admin.Get("/Shop/Admin/" + write, Manage);
            string name = "e" + Tag();
            byte[] small = Picture(75, ImageFormat.Jpeg), middle = Picture(150, ImageFormat.Jpeg);
            // The large image is named "l.JPG" so an upper-case extension is covered; the price
            // and discount fields take plain digits.
            admin.Post(new Dictionary<string, string> { ["txtName"] = name, ["txtPrice"] = "50000", ["txtDCPercent"] = "0", ["txtWeight"] = "4",
                ["txtStone"] = "가넷", ["txtDescription"] = "귀걸이", ["drpdnlstBrand"] = "2", ["btnWrite"] = "등록" },
                new Dictionary<string, (string, byte[])> { ["fileImageS"] = ("s.jpg", small), ["fileImageM"] = ("m.jpg", middle), ["fileImageL"] = ("l.JPG", middle) });
            // The redirect is an absolute URL back to the manage page for the same top and index
            // categories.
            Assert.Equal(Web.PelvoRa + "Shop/Admin/ShopProductManage.aspx?topId=1&indexId=3", admin.Location);

            // The manage list names the small image ProdImgS_ plus the zero-padded five-digit
            // product id, e.g. "00011" parses to 11.
            string image = Regex.Match(admin.Get(admin.Location.Substring(Web.PelvoRa.Length)), "ProdImgS_(\\d{5}).jpg'> " + name + " 50000원").Groups[1].Value;
            int id = int.Parse(image);
            string shop = new Client().Get(List + "3");
            // With no discount the product has no badge, so the shop shows the uploaded jpg as it
            // was saved.
            Assert.Contains("<img src='/Shop/Images/Products/ProdImgS_" + image + ".jpg' border=\"0\"><br>" + name, shop);
            var files = new Client();
            files.Get("/Shop/Images/Products/ProdImgM_" + image + ".jpg");
            // The middle image is served byte for byte as uploaded, so it is stored without
            // re-encoding.
            Assert.Equal(middle, files.Bytes);

            // Edit: the row's fields come from the product; a price that is no number is refused.
            admin.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = admin.LinkText("수정") });
            Assert.Contains("value=\"" + name + "\"", admin.Body);
            Assert.Contains("가넷", admin.Body);
            // The edit form is kept so it can be restored after the refused save below.
            string edit = admin.Body;
            // A price with Korean text is not a number, so the save answers an alert instead of
            // the list.
            admin.Post(new Dictionary<string, string> { [admin.Name("txtPrice")] = "오만원", ["__EVENTTARGET"] = admin.LinkText("저장") });
            Assert.Contains("alert('입력하신 가격정보가 올바르지 안습니다.');", admin.Body);
            // Puts the edit form back as the browser would after the alert's history.back(), so
            // the next post works from it.
            admin.Body = edit;   // history.back()
            // A 20 percent discount puts the product on sale, which the list shows next to the new
            // price.
            admin.Post(new Dictionary<string, string> { [admin.Name("txtPrice")] = "45000", [admin.Name("txtDCPercent")] = "20", ["__EVENTTARGET"] = admin.LinkText("저장") });
            Assert.Contains(name + " 45000원 (할인 20%)", admin.Body);
            // On sale now: the shop shows it with the sale badge.
            Assert.Matches("ProdImgS_" + image + "S\\d{18}\\.gif' border=\"0\"><br>" + name, new Client().Get(List + "3"));

            // Deleting from the list removes the row, the shop entry and the stored images,
            // checked through the anonymous clients below.
            admin.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = admin.LinkText("삭제") });
            Assert.DoesNotContain(name, admin.Body);
            Assert.DoesNotContain("prodId=" + id + "'", new Client().Get(List + "3"));
            files.Get("/Shop/Images/Products/ProdImgM_" + image + ".jpg");
            // The middle image file was fetched successfully earlier; NotFound now shows the
            // delete removed it.
            Assert.Equal(HttpStatusCode.NotFound, files.Status);
        }

        /// <summary>
        /// Each attempt below is refused and none of them creates a product, which the last
        /// assertion checks by name.
        /// </summary>
        [Fact]
        public void WriteProduct_RefusesABadPriceOrWeightAndAnImageThatIsNoJpeg()
        {
            var admin = new Client().SignIn("admin");
            string name = "x" + Tag();
            // The price "5만원" mixes digits and text and is refused with the price alert.
            var form = new Dictionary<string, string> { ["txtName"] = name, ["txtPrice"] = "5만원", ["txtWeight"] = "1", ["txtStone"] = "-", ["btnWrite"] = "등록" };
            admin.Get("/Shop/Admin/WriteProduct.aspx?bypass=true&indexId=3&topId=1", Manage);
            admin.Post(form);
            Assert.Contains("alert('입력하신 가격정보가 올바르지 안습니다.');", admin.Body);

            // Opened without a referrer (from a bookmark), and with no weight.
            form["txtPrice"] = "50000";
            // An empty weight gets the same price alert as a bad price.
            form["txtWeight"] = "";
            // Opened with no referring page, the form still loads with status OK.
            admin.Get("/Shop/Admin/WriteProduct.aspx?bypass=true&indexId=3&topId=1");
            Assert.Equal(HttpStatusCode.OK, admin.Status);
            admin.Post(form);
            Assert.Contains("alert('입력하신 가격정보가 올바르지 안습니다.');", admin.Body);

            form["txtWeight"] = "1";
            // A discount of 101 percent is refused with the price alert.
            form["txtDCPercent"] = "101";
            admin.Get("/Shop/Admin/WriteProduct.aspx?bypass=true&indexId=3&topId=1", Manage);
            admin.Post(form);
            Assert.Contains("alert('입력하신 가격정보가 올바르지 안습니다.');", admin.Body);

            form["txtDCPercent"] = "0";
            admin.Get("/Shop/Admin/WriteProduct.aspx?bypass=true&indexId=3&topId=1", Manage);
            // The small image is named .gif while its bytes are a JPEG, and it is refused with the
            // JPEG-only alert, so the content alone does not decide.
            admin.Post(form, new Dictionary<string, (string, byte[])> { ["fileImageS"] = ("s.gif", Picture(10, ImageFormat.Jpeg)) });
            Assert.Contains("alert('JPEG 파일만 업로드할 수 있습니다.');", admin.Body);
            Assert.DoesNotContain(name, new Client().Get(List + "3"));
        }

        [Fact]
        public void Administrator_AddsEditsMovesAndDeletesTheValuesOfAnOption()
        {
            var admin = new Client().SignIn("admin");
            // A row's value is plain cell text, or for the row opened for editing the value of its
            // txtSelText box; only one of the two groups matches, so joining them gives the text
            // either way.
            Func<string[]> values = () => Regex.Matches(admin.Body, "<tr>\\s*<td>\\d+</td><td>(?:([^<]*)</td>|<input type=\"text\" value=\"([^\"]*)\"[^>]*txtSelText\")")
                .Cast<Match>().Select(m => m.Groups[1].Value + m.Groups[2].Value).ToArray();
            admin.Get("/Shop/Admin/ProductOptionManageForm.aspx");
            // The add button stays disabled until an option is picked.
            Assert.Contains("name=\"btnAddOption\" value=\"추가\" disabled=\"disabled\"", admin.Body);
            // Option 2 is packaging, seeded with two values.
            admin.Post(new Dictionary<string, string> { ["drpdnlstSelectOption"] = "2", ["__EVENTTARGET"] = "drpdnlstSelectOption" });
            Assert.Equal(new[] { "기본 포장", "선물 포장" }, values());

            string tag = "o" + Tag();
            admin.Post(new Dictionary<string, string> { ["txtText"] = tag, ["btnAddOption"] = "추가" });
            Assert.Equal(new[] { "기본 포장", "선물 포장", tag }, values());
            // Selecting a row opens it for editing; up moves it and keeps it selected.
            admin.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = admin.LinkText("선택", 2) });
            // The selected third row moves one place up and stays selected, so the save below
            // applies to it.
            admin.Post(new Dictionary<string, string> { ["btnUp"] = "위로" });
            Assert.Equal(new[] { "기본 포장", tag, "선물 포장" }, values());
            // Saving the edited text writes the value back and the detail page shows it.
            admin.Post(new Dictionary<string, string> { [admin.Name("txtSelText")] = tag + "!", ["__EVENTTARGET"] = admin.LinkText("저장") });
            Assert.Equal(new[] { "기본 포장", tag + "!", "선물 포장" }, values());
            // The new value's id is not known, hence \d+; it follows the default packaging value 4
            // in the order set above.
            Assert.Matches("포장 <select[^>]*>\\s*<option value=\"4\">기본 포장</option>\\s*<option value=\"\\d+\">" + tag + "!</option>", new Client().Get(Detail + "10"));

            // The row index is zero-based: after the move the tagged value is at 1, as it was at 2
            // before.
            admin.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = admin.LinkText("선택", 1) });
            admin.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = admin.LinkText("삭제") });
            Assert.Equal(new[] { "기본 포장", "선물 포장" }, values());

            // Opened with an option in its address, another option is still picked.
            admin.Get("/Shop/Admin/ProductOptionManageForm.aspx?optId=2");
            // The optId in the address selects the first option shown but does not override a
            // later pick; option 1 must come back selected.
            admin.Post(new Dictionary<string, string> { ["drpdnlstSelectOption"] = "1", ["__EVENTTARGET"] = "drpdnlstSelectOption" });
            Assert.Equal(HttpStatusCode.OK, admin.Status);
            Assert.Contains("<option selected=\"selected\" value=\"1\">", admin.Body);
        }

        [Fact]
        public void SaleBadgeSetUp_ComposesPreviewsWhereClicked_AndAppliesThemToTheSaleProducts()
        {
            var admin = new Client().SignIn("admin");
            // The 18-digit part of a composed image name changes when it is composed again, so the
            // name before applying is kept to compare.
            string before = Regex.Match(new Client().Get(Detail + "5"), "ProdImgM_00005S\\d{18}").Value;
            admin.Get("/DesktopDefault.aspx?pageid=81");
            // The font list contains NanumGothic, so the font must be installed where the portal
            // runs.
            Assert.Contains(">NanumGothic</option>", admin.Body);
            Assert.Contains("src=\"/Shop/Images/Sale/Over1.gif\"", admin.Body);

            // A click on the large image puts the overlay there; the three sizes are composed again.
            admin.Post(new Dictionary<string, string> { [admin.Name("txtAppendString")] = "%", [admin.Name("ImageButton1") + ".x"] = "190", [admin.Name("ImageButton1") + ".y"] = "240" });
            // Each click composes three previews, numbered _0, _1 and _2.
            var previews = Regex.Matches(admin.Body, "/Shop/Images/CompositionImage\\d+_[012]\\.gif").Cast<Match>().Select(m => m.Value).ToArray();
            Assert.Equal(3, previews.Length);
            var files = new Client();
            // The widths come back in that order: 300 for _0, 150 for _1, 75 for _2.
            Assert.Equal(new[] { 300, 150, 75 }, previews.Select(p => { files.Get(p); return GifWidth(files.Bytes); }));

            // Applying recomposes the sale products' images and redirects to the shop front page.
            admin.Post(new Dictionary<string, string> { [admin.Name("btnApply")] = "적용" });
            Assert.Equal(Main, admin.Location);
            string after = Regex.Match(new Client().Get(Detail + "5"), "ProdImgM_00005S\\d{18}").Value;
            Assert.NotEqual("", after);
            Assert.NotEqual(before, after);
        }

        /// <summary>
        /// Page 82 serves both best and recommended badges, picked by the kind query value; without
        /// it the module fails with status 500.
        /// </summary>
        [Fact]
        public void BestOrRecommendedBadgeSetUp_NeedsItsKind_AndSavesTheSettingsOfThatKind()
        {
            var admin = new Client().SignIn("admin");
            admin.Get("/DesktopDefault.aspx?pageid=82");
            Assert.Equal(HttpStatusCode.InternalServerError, admin.Status);

            admin.Get("/DesktopDefault.aspx?pageid=82&kind=R");
            Assert.Contains("src=\"/Shop/Images/Recom/Over1.gif\"", admin.Body);
            admin.Post(new Dictionary<string, string> { [admin.Name("txtOverRotate")] = "10", [admin.Name("ImageButton1") + ".x"] = "190", [admin.Name("ImageButton1") + ".y"] = "240" });
            // Previews of kind R carry the letter before the size index, unlike sale previews.
            Assert.Matches("/Shop/Images/CompositionImage\\d+R_1\\.gif", admin.Body);
            admin.Post(new Dictionary<string, string> { [admin.Name("btnApply")] = "적용" });
            Assert.Equal(Main, admin.Location);

            // Settings are kept per kind: R now reads 10 for rotation while B still shows 0.
            Assert.Matches("value=\"10\"[^>]*txtOverRotate", admin.Get("/DesktopDefault.aspx?pageid=82&kind=R"));
            Assert.Matches("value=\"0\"[^>]*txtOverRotate", admin.Get("/DesktopDefault.aspx?pageid=82&kind=B"));
        }

        [Fact]
        public void OverlayPicker_ListsAndUploadsOverlays_GifOrJpgOnly_AndTheSetUpComposesWithTheOneChosen()
        {
            // The set-up modules open the picker (Chapter20/ShopOverImageManager.aspx) of their kind; an overlay there calls
            // the module's SetOverImage(name), which puts the name into hiddenOverImage and posts lnkbtnChangeOverImage back.
            var admin = new Client().SignIn("admin");
            // A separate anonymous client fetches the files, so serving them does not depend on
            // the admin session.
            var files = new Client();
            // Runs once for the sale and once for the recommended kind; each has its own overlay
            // folder and set-up page.
            foreach (var (kind, folder, setUp) in new[] { ("S", "Sale", "/DesktopDefault.aspx?pageid=81"), ("R", "Recom", "/DesktopDefault.aspx?pageid=82&kind=R") })
            {
                // Switches the set-up module to the given overlay through its postback and returns
                // the bytes of the large (_0) preview composed with it.
                Func<string, byte[]> preview = overlay =>
                {
                    admin.PostBack(admin.Link("lnkbtnChangeOverImage"), "", new Dictionary<string, string> { ["hiddenOverImage"] = overlay });
                    Assert.Contains("src=\"/Shop/Images/" + folder + "/" + overlay + "\"", admin.Body);
                    // Sale previews have no kind letter in their name, so the pattern adds the
                    // letter only for other kinds.
                    files.Get(Regex.Match(admin.Body, "/Shop/Images/CompositionImage\\d+" + (kind == "S" ? "" : kind) + "_0\\.gif").Value);
                    return files.Bytes;
                };
                // A fresh lowercase name each run, so the upload does not meet a file left by an
                // earlier run.
                string name = "t" + Tag() + ".gif";
                admin.Get("/Chapter20/ShopOverImageManager.aspx?kind=" + kind);
                // Each overlay in the picker is a link that calls opener.SetOverImage with its
                // file name and closes the picker window.
                Assert.Contains("<a href=\"javascript:opener.SetOverImage('Over1.gif');window.close();\"><img src='/Shop/Images/" + folder + "/Over1.gif'", admin.Body);
                try
                {
                    // The name as Internet Explorer sends it: the whole path on the client.
                    admin.Post(new Dictionary<string, string> { ["btnImageUpload"] = "올리기" },
                        new Dictionary<string, (string, byte[])> { ["fileOverImage"] = ("C:\\My Pictures\\" + name.ToUpper(), Picture(40, ImageFormat.Gif)) });
                    Assert.Contains("javascript:opener.SetOverImage('" + name + "')", admin.Body);
                    files.Get("/Shop/Images/" + folder + "/" + name);
                    Assert.True(IsGif(files.Bytes));

                    // The set-up page is loaded first so the two postbacks in preview have its
                    // form.
                    admin.Get(setUp);
                    // Composing with the uploaded overlay must give a different preview than with
                    // Over1.gif.
                    Assert.NotEqual(preview("Over1.gif"), preview(name));
                }
                finally
                {
                    // Deletes the uploaded overlay from the portal's files even when an assertion
                    // failed, so later runs start with the same overlays.
                    File.Delete(Src("Shop/Images/" + folder + "/" + name));
                }
            }
            // Picker of kind B; a text file is refused with the alert that only JPEG or GIF may be
            // uploaded.
            admin.Get("/Chapter20/ShopOverImageManager.aspx?kind=B");
            admin.Post(new Dictionary<string, string> { ["btnImageUpload"] = "올리기" },
                new Dictionary<string, (string, byte[])> { ["fileOverImage"] = ("note.txt", Encoding.ASCII.GetBytes("text")) });
            Assert.Contains("alert('Jpeg나 Gif 형식의 파일만 업로드 가능합니다.')", admin.Body);
        }
    }
}
