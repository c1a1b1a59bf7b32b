/*
 * Stores uploaded image files in the tbBLOB table and lists the stored images' id and name in a
 * data list. On the first request Page_Load calls Bind, which reads the id and name of every row
 * and binds them to DataList1. On upload, btnUpload_Click copies the posted file's name, byte
 * length, content type and bytes into a parameterized insert, then calls Bind again so the list
 * includes the new row. Both methods open their own connection from the SqlConnectionString app
 * setting.
 */
namespace Chapter17.BLOB {
  using System;
  using System.Data;
  using System.Data.SqlClient;
  using System.IO;
  using System.Configuration;
  using System.Web;
  using System.Web.SessionState;
  using System.Web.UI;
  using System.Web.UI.WebControls;
  using System.Web.UI.HtmlControls;

  /// <summary>
  ///   这个类允许把图像保存在数据库中。
  /// </summary>
  public class ImageUpload : System.Web.UI.Page {
    
    protected System.Web.UI.WebControls.DataList DataList1;
    protected System.Web.UI.WebControls.Button btnUpload;
    protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
    protected System.Web.UI.HtmlControls.HtmlInputFile fileImage;

    private void Page_Load(object sender, System.EventArgs e) {
      // 第一次执行该页时绑定 DataList 控件。
      if (!IsPostBack)
        Bind();
    }

    /// <summary>
    ///   把图像的名称和选择用于 DataList 控件。
    /// </summary>
    protected void Bind() {
      string connectionString =ConfigurationSettings.AppSettings["SqlConnectionString"];
      String commandString = "select id, name from tbBLOB";

      // 创建一个新的 SQL 连接。
      SqlConnection con = new SqlConnection(connectionString);

      // 这个 SQL 命令选择表格中的所有行。
      SqlCommand cmd = new SqlCommand(commandString, con);

      // 打开数据库
      con.Open();

      SqlDataReader reader = null;
      try {
        // 执行命令。
        reader = cmd.ExecuteReader();

        // 把它绑定到 DataList 控件。
        DataList1.DataSource = reader;
        // DataBind reads straight from the open reader, so it must run before the finally block
        // closes the connection.
        DataList1.DataBind();

        reader.Close();
      } catch {
      } finally {
        // 关闭数据库
        con.Close();
      }
    }

    /// <summary>
    /// InitializeComponent runs before base.OnInit so the Page_Load handler is subscribed before
    /// the Load event is raised.
    /// </summary>
    protected override void OnInit(EventArgs e) {
      // 创建器调用是必需的。
      InitializeComponent();
      base.OnInit(e);
    }

    /// <summary>
    ///   创建器支持必需的方法 - 不要用代码编辑器修改
    ///   方法的内容。
    /// </summary>
    private void InitializeComponent() {
      btnUpload.Click += new System.EventHandler(this.btnUpload_Click);
      this.Load += new System.EventHandler(this.Page_Load);
    }

    private void btnUpload_Click(object sender, System.EventArgs e) {
      // 得到图像的名称。
      string pictureName = System.IO.Path.GetFileName(fileImage.PostedFile.FileName);

      // 得到图像文件的大小，它用于创建字节数组。
      int length = fileImage.PostedFile.ContentLength;
      // The buffer is sized from ContentLength; for example, a 2048-byte upload gives a
      // 2048-element array, and the same 2048 is stored as @size.
      byte[] picture = new byte[length];

      // 把图像文件的内容放在该字节数组中。
      Stream stream = fileImage.PostedFile.InputStream;

      // 定义 SQL 命令
      // 使用命令参数是个好方法-
      // 它们减少受到 SQL Injection 攻击的可能性。
      String commandString = "insert into tbBLOB ";
      commandString += "(name, size, type, image) ";
      commandString += "values (@name, @size, @type, @image) ";

      // 设置连接字符串。
      string connectionString =
       ConfigurationSettings.AppSettings["SqlConnectionString"];

      // 创建一个新的 SQL 连接。
      SqlConnection con = new SqlConnection(connectionString);
      SqlCommand cmd = new SqlCommand(commandString, con);

      // 把数据读进字节数组。
      stream.Read(picture, 0, length);

      // 为每个参数限制长度。
      cmd.Parameters.Add(new SqlParameter("@name", SqlDbType.VarChar, 50)).Value = pictureName;
      // The int length widens implicitly into the BigInt parameter.
      cmd.Parameters.Add(new SqlParameter("@size", SqlDbType.BigInt)).Value = length;
      cmd.Parameters.Add(new SqlParameter("@type", SqlDbType.VarChar, 30)).Value = fileImage.PostedFile.ContentType;
      cmd.Parameters.Add(new SqlParameter("@image", SqlDbType.Image)).Value = picture;

      // 打开连接，执行 SQL 语句，处理异常，关闭连接。
      con.Open();
      try {
        cmd.ExecuteNonQuery();
      } catch (Exception err) {
        string s = err.Message;
      } finally {
        con.Close();
     }

      // 完成时，重新绑定该列表。 
      Bind();
    }
  }
}
