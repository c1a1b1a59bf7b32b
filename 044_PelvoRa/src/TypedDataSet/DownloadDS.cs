/*
 * A typed DataSet holding the download board's posts and their comments, linked by dnID. The
 * constructor adds both tables before the relation, because the relation needs the columns of
 * both. Creating the relation also puts a foreign key on the comments, so a comment whose dnID has
 * no post is rejected while constraints are enforced. The nested DownloadBoardDataTable makes each
 * of its rows a DownloadBoardRow, which is what its indexer, FindBydnID and the typed getters rely
 * on.
 */
using System;
using System.Data;

namespace PelvoRa.TypedDataSet
{
	/// <summary>
	/// 자료실의 형식화된 DataSet: 올린 자료(DownloadBoard)와 그 의견(DownloadBoardComment).
	/// DownloadDB가 채우고, 화면들은 캐시("DownloadDS")에 두고 메모리에서 거른다.
	/// </summary>
	public class DownloadDS : DataSet
	{
		private DownloadBoardDataTable tableDownloadBoard;
		private DataTable tableDownloadBoardComment;

		public DownloadDS()
		{
			this.DataSetName = "DownloadDS";
			tableDownloadBoard = new DownloadBoardDataTable();
			this.Tables.Add(tableDownloadBoard);

			tableDownloadBoardComment = new DataTable("DownloadBoardComment");
			tableDownloadBoardComment.Columns.Add("dcID", typeof(int));
			tableDownloadBoardComment.Columns.Add("dnID", typeof(int));
			tableDownloadBoardComment.Columns.Add("dcWriterName", typeof(string));
			tableDownloadBoardComment.Columns.Add("dcComment", typeof(string));
			tableDownloadBoardComment.Columns.Add("dcRegDate", typeof(DateTime));
			// The key makes a second comment with the same dcID throw ConstraintException when
			// added.
			tableDownloadBoardComment.PrimaryKey = new DataColumn[] {tableDownloadBoardComment.Columns["dcID"]};
			this.Tables.Add(tableDownloadBoardComment);

			// The relation's default foreign key cascades deletes, so removing a post also removes
			// its comment rows.
			this.Relations.Add("DownloadBoardDownloadBoardComment", tableDownloadBoard.Columns["dnID"], tableDownloadBoardComment.Columns["dnID"]);
		}

		public DownloadBoardDataTable DownloadBoard
		{
			get{return tableDownloadBoard;}
		}

		public class DownloadBoardDataTable : DataTable
		{
			public DownloadBoardDataTable() : base("DownloadBoard")
			{
				Columns.Add("dnID", typeof(int));
				Columns.Add("dnWriterID", typeof(string));
				Columns.Add("dnWriterName", typeof(string));
				Columns.Add("dnSubject", typeof(string));
				Columns.Add("dnDescription", typeof(string));
				Columns.Add("dnFileName", typeof(string));
				Columns.Add("dnRating", typeof(int));
				Columns.Add("dnVoteCount", typeof(int));
				Columns.Add("dnCommentCount", typeof(int));
				Columns.Add("dnRegDate", typeof(DateTime));
				Columns.Add("dnCategory", typeof(byte));
				Columns.Add("dnLanguage", typeof(byte));
				Columns.Add("dnTarget", typeof(byte));
				Columns.Add("dnDownloadCount", typeof(int));
				// Without this key Rows.Find in FindBydnID would throw, since Find needs a primary
				// key.
				PrimaryKey = new DataColumn[] {Columns["dnID"]};
			}

			public DownloadBoardRow this[int index]
			{
				get{return (DownloadBoardRow)Rows[index];}
			}

			public DownloadBoardRow FindBydnID(int dnID)
			{
				// Gives null when no row has this dnID.
				return (DownloadBoardRow)Rows.Find(dnID);
			}

			protected override Type GetRowType()
			{
				return typeof(DownloadBoardRow);
			}

			/// <summary>
			/// NewRow and filling both create rows here. Without this override the rows would be
			/// plain DataRows, and the casts in the indexer and FindBydnID would throw
			/// InvalidCastException.
			/// </summary>
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
			{
				return new DownloadBoardRow(builder);
			}
		}

		public class DownloadBoardRow : DataRow
		{
			internal DownloadBoardRow(DataRowBuilder rb) : base(rb)
			{
			}

			/// <summary>
			/// Each getter casts the stored value directly, so a DBNull column throws
			/// InvalidCastException. There are no setters, so writes must go through
			/// this["column"].
			/// </summary>
			public int dnID				{get{return (int)this["dnID"];}}
			public string dnWriterID	{get{return (string)this["dnWriterID"];}}
			public string dnWriterName	{get{return (string)this["dnWriterName"];}}
			public string dnSubject		{get{return (string)this["dnSubject"];}}
			public string dnDescription	{get{return (string)this["dnDescription"];}}
			public string dnFileName	{get{return (string)this["dnFileName"];}}
			public int dnRating			{get{return (int)this["dnRating"];}}
			public int dnVoteCount		{get{return (int)this["dnVoteCount"];}}
			public int dnCommentCount	{get{return (int)this["dnCommentCount"];}}
			public DateTime dnRegDate	{get{return (DateTime)this["dnRegDate"];}}
			public byte dnCategory		{get{return (byte)this["dnCategory"];}}
			public byte dnLanguage		{get{return (byte)this["dnLanguage"];}}
			public byte dnTarget		{get{return (byte)this["dnTarget"];}}
			public int dnDownloadCount	{get{return (int)this["dnDownloadCount"];}}

			/// <summary>
			/// Uses the relation by name and gives an empty array for a post with no comments.
			/// </summary>
			public DataRow[] GetDownloadBoardCommentRows()
			{
				return GetChildRows("DownloadBoardDownloadBoardComment");
			}
		}
	}
}
