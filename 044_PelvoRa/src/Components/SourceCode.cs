/*
 * Declares two plain data holders with public fields and no behavior; callers set and read each
 * field directly, and nothing is validated here.
 */
namespace PelvoRa.Components {
  using System.Data.SqlClient;
  using System.Web;
  using System.Web.UI;
  using System.Data.Common;
  using PelvoRa.Components;
  using PelvoRa.Components.Common;
  /// <summary>
  /// Summary description for BoardLactureData.
  /// </summary>
  public class BoardLactureData {
    /// <summary>
    /// Numeric fields start at 0 until assigned, so a zero ID cannot be told apart from an unset
    /// one.
    /// </summary>
    public int ID;
    public int GroupID;
    public string Subject;
    public string Writer;
    public string Email;
    public string Content;
    public string Password;
    public string UserIP;
    public string UserID;
    // 글내용 형식
    public byte Format;
    // 파일첨부 갯수
    public byte FileCount;
    // 아바타 사용 여부
    public bool UseAvatar;
    // 아바타 아이콘
    public byte AvatarExpression;
  }

  public class BoardLactureInfo {
  public int BBSID;
  public string BBSSubject;
  public string BBSTable;
  public string BBSHtml;
  public string BBSImage;
  public byte BBSDisplayType;
  public string BBSRoles;
  public string BBSImageHeadName;
  public string BBSCssClassHead;
  public string BBSMessage;
  public string BBSMsgContent;
  public bool BBSMsgDisplay;
  public byte BBSType;
  public string BBSPageNameList;
  public string BBSPageNameWrite;
  public string BBSPageNameEdit;
  public string BBSPageNameReply;
  public string BBSPageNameContent;
  /// <summary>
  /// The empty constructor leaves every string null, not empty, every byte 0 and BBSMsgDisplay
  /// false.
  /// </summary>
  public BoardLactureInfo() {
  }

}
}
