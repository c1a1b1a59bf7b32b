/*
 * Streams one stored image from tbBLOB to the HTTP response. It takes the row id from the query
 * string and sets the response content type from the row's type column. It then copies the image
 * column to the output stream in 2048-byte chunks.
 */
using System;
using System.Web;
using System.Configuration;

using System.Data;
using System.Data.SqlClient;

namespace Chapter16.BLOB
{
	/// <summary>
	/// GetImage에 대한 요약 설명입니다.
	/// </summary>
	public class GetImage : System.Web.IHttpHandler 
	{
		public void ProcessRequest(HttpContext context)
		{
			int id = Convert.ToInt32(context.Request.QueryString["id"]);

			string connStr = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string sql ="select size, type, image from tbBLOB ";
			sql+="where id=@id";

			SqlConnection conn = new SqlConnection(connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);
			cmd.Parameters.Add("@id", SqlDbType.Int).Value = id;

			conn.Open();

			try
			{ 
				SqlDataReader reader;	
				// SequentialAccess means columns must be read in order (size, then type, then
				// image), so reading type after image would fail.
				reader = cmd.ExecuteReader(CommandBehavior.SequentialAccess);    
				reader.Read();            
				long size = reader.GetInt64(0);
				string ContentType = reader.GetString(1);

				int bufferSize = 2048;
				byte[] outByte = new byte[bufferSize];
				long chSize;
				long curPos = 0;
				context.Response.ContentType = ContentType;

				do
				{			        
					// GetBytes returns how many bytes it copied. For a 5000-byte image the chunks
					// are 2048, 2048 and 904, and the short last chunk ends the loop. For exactly
					// 4096 bytes, a third call returns 0 and breaks.
					chSize = reader.GetBytes(2, curPos, outByte, 0, bufferSize);
					if (chSize ==0) break;

					context.Response.OutputStream.Write(outByte, 0, (int)chSize);
					curPos += chSize;
				
				}while(bufferSize == chSize);

			}
			catch(Exception exp)
			{
				string err_msg = exp.Message;
			}
			finally
			{
				conn.Close();
			}

		}

		public bool IsReusable
		{
			get { return true; }
		}
	}
}
