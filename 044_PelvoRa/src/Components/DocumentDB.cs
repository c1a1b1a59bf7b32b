/*
 * Reads one stored document by its id through the GetDocumentContent procedure and returns an open
 * reader over that row.
 */
namespace PelvoRa
{
	using System;
	using System.Configuration;
	using System.Data;
	using System.Data.SqlClient;

	public class DocumentDB
	{
		/// <summary>
		/// 저장된 문서 하나 (FileName, ContentType, Content, ContentSize). 리더를 닫으면 연결도 닫힌다.
		/// </summary>
		public SqlDataReader GetDocumentContent(int documentId)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("GetDocumentContent", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@DocumentID", SqlDbType.Int)).Value = documentId;

			// The caller owns the returned reader. Closing it also closes this connection, so
			// close it only after the content has been read.
			myConnection.Open();
			return myCommand.ExecuteReader(CommandBehavior.CloseConnection);
		}
	}
}
