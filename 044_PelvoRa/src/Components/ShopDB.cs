/*
 * Wraps the shop's SQL Server stored procedures for categories, products, reviews, product
 * options, the shopping cart and image-overlay settings, and also manages the product image files
 * on disk. Every method builds its own SqlConnection from the connectionString app setting, so the
 * class keeps no state and its methods can be called in any order. Read methods return either an
 * open SqlDataReader or a filled DataSet. Write methods return 1 on success and -1 when execution
 * throws. Product add, update and delete run inside a transaction that commits only after the
 * matching ProdImg files have been written or removed.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;
using System.Web;

namespace PelvoRa.Components
{
	/// <summary>
	/// ShopDB の概要の説明です。
	/// </summary>
	public class ShopDB
	{
		/// <summary>
		/// The class has no fields, so one instance can serve any number of calls: each method
		/// opens and closes its own connection.
		/// </summary>
		public ShopDB()
		{
		}
		// カテゴリー・トップリスト取得メソッド
		public SqlDataReader GetCategoryTopList()
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_GetCategoryTopList", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			_cnn.Open();
			// The reader is returned unread. CommandBehavior.CloseConnection ties the connection's
			// lifetime to the reader, so the caller must close or dispose the reader to release
			// the connection. Every SqlDataReader method in this class follows this pattern.
			SqlDataReader _dr = cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
			return _dr;
		}
		// カテゴリー・インデックスリスト取得メソッド
		public SqlDataReader GetCategoryIndexList(int topId)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_GetCategoryIndexList", _cnn);
			// The top category id goes in as @TopID. The returned reader follows the same close
			// rule as GetCategoryTopList.
			cmd1.Parameters.Add(new SqlParameter("@TopID", System.Data.SqlDbType.Int)).Value = topId;
			cmd1.CommandType = CommandType.StoredProcedure;
			_cnn.Open();
			SqlDataReader _dr = cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
			return _dr;
		}
		//レビュー取得ストアドプロシージャ
		public DataSet GetReviewList(int prodId)
		{
			// The connection is never opened here. SqlDataAdapter.Fill opens a closed connection
			// itself and closes it again before returning, so the caller has no reader to close.
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlDataAdapter adapter1 = new SqlDataAdapter("Shop_GetReviewList", _cnn);
			adapter1.SelectCommand.CommandType = CommandType.StoredProcedure;
			adapter1.SelectCommand.Parameters.Add(new SqlParameter("@ProductID", System.Data.SqlDbType.Int)).Value = prodId;
			DataSet ds1 = new DataSet();
			// The rows land in a DataSet table named ReviewList, and that name is how they are
			// looked up afterwards.
			adapter1.Fill(ds1, "ReviewList");
			return ds1;
		}

		// レビュー書き込みストアドプロシージャ
		public int AddReview(int productId, string userId, string userName, string comment)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_AddReview", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			cmd1.Parameters.Add(new SqlParameter("@ProductID", System.Data.SqlDbType.Int)).Value = productId;
			// @UserID is fixed-length Char(12), so SQL Server pads a shorter value with trailing
			// spaces.
			cmd1.Parameters.Add(new SqlParameter("@UserID", System.Data.SqlDbType.Char, 12)).Value = userId;
			cmd1.Parameters.Add(new SqlParameter("@UserName", System.Data.SqlDbType.NVarChar, 20)).Value = userName;
			// Each declared Size caps its string, because SqlClient truncates an input value
			// longer than the parameter's Size. Names beyond 20 characters and comments beyond
			// 3850 are therefore cut short rather than rejected.
			cmd1.Parameters.Add(new SqlParameter("@Comments", System.Data.SqlDbType.NVarChar, 3850)).Value = comment;
			// Open sits outside the try block, so a failure to connect reaches the caller as an
			// exception rather than as -1. Only failures from ExecuteNonQuery map to -1.
			_cnn.Open();
			int result;
			try 
			{
				cmd1.ExecuteNonQuery();
				// 1 only means that no exception occurred. The affected-row count returned by
				// ExecuteNonQuery is discarded, so a call that matches no row still returns 1.
				result = 1;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				result = -1;
			}
			finally
			{
				// Close runs on both the success and the failure path, so the connection is always
				// released once Open has succeeded.
				_cnn.Close();
			}
			return result;
		}
		// 商品取得ストアドプロシージャ
		public SqlDataReader GetProduct(int prodId)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_GetProduct", _cnn);
			// The product id goes in as @ID, not as @ProductID like in the review and delete
			// calls. Each name must match the procedure's own parameter name.
			cmd1.Parameters.Add(new SqlParameter("@ID", System.Data.SqlDbType.Int)).Value = prodId;
			cmd1.CommandType = CommandType.StoredProcedure;
			_cnn.Open();
			SqlDataReader _dr = cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
			return _dr;
		}
		//オプション定義取得ストアドプロシージャ
		public SqlDataReader GetProductOptionDefList(int optionId)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_GetProductOptionDefList", _cnn);
			// The option id goes in as @OptionID, and the reader follows the same close rule.
			cmd1.Parameters.Add(new SqlParameter("@OptionID", System.Data.SqlDbType.Int)).Value = optionId;
			cmd1.CommandType = CommandType.StoredProcedure;
			_cnn.Open();
			SqlDataReader _dr = cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
			return _dr;
		}
		//商品オプションリスト取得ストアドプロシージャ
		public SqlDataReader GetProductOptList(int prodId)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_GetProductOptList", _cnn);
			// This call uses @ProdID as its parameter name, a third spelling for a product id in
			// this class.
			cmd1.Parameters.Add(new SqlParameter("@ProdID", System.Data.SqlDbType.Int)).Value = prodId;
			cmd1.CommandType = CommandType.StoredProcedure;
			_cnn.Open();
			SqlDataReader _dr = cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
			return _dr;
		}


		// オプション定義値登録ストアドプロシージャ
		public int AddProductOptDef(int optionId, string text)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_AddProductOptDef", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			cmd1.Parameters.Add(new SqlParameter("@OptionID", System.Data.SqlDbType.Int)).Value = optionId;
			// The text is capped at 150 characters, the same limit that UpdateProductOptDef uses.
			cmd1.Parameters.Add(new SqlParameter("@Text", System.Data.SqlDbType.NVarChar, 150)).Value = text;
			_cnn.Open();
			int result;
			try 
			{
				cmd1.ExecuteNonQuery();
				result = 1;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				result = -1;
			}
			finally
			{
				_cnn.Close();
			}
			return result;
		}

		// オプション定義値更新ストアドプロシージャ
		public int UpdateProductOptDef(int id, string text)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_UpdateProductOptDef", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			// This method takes id as @ID, while AddProductOptDef takes optionId as @OptionID.
			cmd1.Parameters.Add(new SqlParameter("@ID", System.Data.SqlDbType.Int)).Value = id;
			cmd1.Parameters.Add(new SqlParameter("@Text", System.Data.SqlDbType.NVarChar, 150)).Value = text;
			_cnn.Open();
			int result;
			try 
			{
				cmd1.ExecuteNonQuery();
				result = 1;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				result = -1;
			}
			finally
			{
				_cnn.Close();
			}
			return result;
		}

		// オプション定義値順序変更ストアドプロシージャ
		public int UpdateProductOptDefOrder(int id, int sortOrder)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_UpdateProductOptDefOrder", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			cmd1.Parameters.Add(new SqlParameter("@ID", System.Data.SqlDbType.Int)).Value = id;
			// The sort order is passed without any check. Any int, including a negative value or
			// one equal to another row's order, reaches the procedure as given.
			cmd1.Parameters.Add(new SqlParameter("@SortOrder", System.Data.SqlDbType.Int)).Value = sortOrder;
			_cnn.Open();
			int result;
			try 
			{
				cmd1.ExecuteNonQuery();
				result = 1;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				result = -1;
			}
			finally
			{
				_cnn.Close();
			}
			return result;
		}

		// オプション定義値削除ストアドプロシージャ
		public int DeleteProductOptDef(int id)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_DeleteProductOptDef", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			// Returns 1 or -1 under the same rules as the other writes. Deleting an id with no
			// matching row still gives 1.
			cmd1.Parameters.Add(new SqlParameter("@ID", System.Data.SqlDbType.Int)).Value = id;
			_cnn.Open();
			int result;
			try 
			{
				cmd1.ExecuteNonQuery();
				result = 1;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				result = -1;
			}
			finally
			{
				_cnn.Close();
			}
			return result;
		}

		// おすすめの商品を指定された件数取得ストアドプロシージャ
		public SqlDataReader GetRcommendationList(int count)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_GetRecommendationList", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			// @COUNT carries the requested number of rows unchecked, so zero or a negative number
			// reaches the procedure as given.
			cmd1.Parameters.Add(new SqlParameter("@COUNT", System.Data.SqlDbType.Int)).Value = count;
			_cnn.Open();
			SqlDataReader _dr = cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
			return _dr;
		}

		// 商品オプション取得ストアドプロシージャ
		public SqlDataReader GetProductOptionList()
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			// Takes no parameters and returns the full result of the procedure as a reader the
			// caller must close.
			SqlCommand cmd1 = new SqlCommand("Shop_GetProductOptionList", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			_cnn.Open();
			SqlDataReader _dr = cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
			return _dr;
		}

		// 人気商品リスト取得ストアドプロシージャ
		public SqlDataReader GetBestProdectList()
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			// Takes no parameters. The reader must be closed by the caller to free the connection.
			SqlCommand cmd1 = new SqlCommand("Shop_GetBestProdectList", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			_cnn.Open();
			SqlDataReader _dr = cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
			return _dr;
		}

		// ブランドリスト取得ストアドプロシージャ
		public SqlDataReader GetBrandList()
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			// Takes no parameters. The reader follows the same close rule as the other reader
			// methods.
			SqlCommand cmd1 = new SqlCommand("Shop_GetBrandList", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			_cnn.Open();
			SqlDataReader _dr = cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
			return _dr;
		}

		// 商品リスト取得ストアドプロシージャ
		public DataSet GetProductListByIndexId(int indexId)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlDataAdapter adapter1 = new SqlDataAdapter("Shop_GetProductListByIndexId", _cnn);
			adapter1.SelectCommand.CommandType = CommandType.StoredProcedure;
			adapter1.SelectCommand.Parameters.Add(new SqlParameter("@IndexID", System.Data.SqlDbType.Int)).Value = indexId;
			DataSet ds1 = new DataSet();
			// Fill opens and closes the connection by itself, and the results are stored in a
			// table named ProductList.
			adapter1.Fill(ds1, "ProductList");
			return ds1;
		}

		// 商品の削除ストアドプロシージャ
		public int DeleteIProd(int productId)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_DeleteProduct", _cnn);
			cmd1.Parameters.Add(new SqlParameter("@ProductID", System.Data.SqlDbType.Int)).Value = productId;
			cmd1.CommandType = CommandType.StoredProcedure;
			_cnn.Open();

			// The transaction keeps the database delete uncommitted until the image files are
			// handled. An exception while deleting a file therefore rolls the product row back.
			SqlTransaction _tran = _cnn.BeginTransaction();
			cmd1.Transaction = _tran;

			int result;
			try 
			{
				// The database delete runs first. If it throws, no image file is touched.
				cmd1.ExecuteNonQuery();

				// 商品情報を削除
				string tempString = "0000" + productId;
				// Zero-pads the id to five digits by prefixing four zeros and keeping the last
				// five characters. For example, 42 becomes 000042 and then 00042, and 7 becomes
				// 00007. An id of 123456 keeps only 23456.
				tempString = tempString.Substring(tempString.Length - 5);
				// HttpContext.Current is null outside a web request. In that case this line
				// throws, and the catch block rolls back and returns -1.
				string fileLocation = HttpContext.Current.Server.MapPath("/Shop/Images/Products/") + "ProdImg";
				// Each size letter names one file, such as ProdImgS_00042.jpg. The Exists check
				// skips a size whose file is missing instead of failing.
				string fileName = fileLocation + "S_" + tempString + ".jpg";
				if(System.IO.File.Exists(fileName))
					System.IO.File.Delete(fileName);
				fileName = fileLocation + "M_" + tempString + ".jpg";
				if(System.IO.File.Exists(fileName))
					System.IO.File.Delete(fileName);
				fileName = fileLocation + "L_" + tempString + ".jpg";
				if(System.IO.File.Exists(fileName))
					System.IO.File.Delete(fileName);
				// Commit comes only after all three file steps. A rollback in the catch restores
				// the product row, but image files deleted before the failure stay deleted.
				_tran.Commit();
				result = 1;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				_tran.Rollback();
				result = -1;
			}
			finally
			{
				// Closing the connection here also ends the transaction, which by this point has
				// been committed or rolled back.
				_cnn.Close();
			}
			return result;
		}

		// 商品更新ストアドプロシージャ
		public int UpdateProduct(int prodId, string name, string description, int price, int discountPercent, bool absence, System.Web.HttpPostedFile imageS, System.Web.HttpPostedFile imageM, System.Web.HttpPostedFile imageL, int brandId, int weight, string stone)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_UpdateProduct", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			cmd1.Parameters.Add(new SqlParameter("@ID", System.Data.SqlDbType.Int)).Value = prodId;
			cmd1.Parameters.Add(new SqlParameter("@Name", System.Data.SqlDbType.NVarChar, 40)).Value = name;
			cmd1.Parameters.Add(new SqlParameter("@Description", System.Data.SqlDbType.NText)).Value = description;
			// Price is an int sent as Money, so this method can only store whole amounts.
			cmd1.Parameters.Add(new SqlParameter("@Price", System.Data.SqlDbType.Money)).Value = price;
			cmd1.Parameters.Add(new SqlParameter("@DiscountPercent", System.Data.SqlDbType.Int)).Value = discountPercent;
			cmd1.Parameters.Add(new SqlParameter("@Absence", System.Data.SqlDbType.Bit)).Value = absence;
			cmd1.Parameters.Add(new SqlParameter("@BrandID", System.Data.SqlDbType.Int)).Value = brandId;
			cmd1.Parameters.Add(new SqlParameter("@Weight", System.Data.SqlDbType.Int)).Value = weight;
			cmd1.Parameters.Add(new SqlParameter("@Stone", System.Data.SqlDbType.NVarChar, 50)).Value = stone;
			_cnn.Open();
			// The row update stays uncommitted until every posted image has been checked and
			// saved.
			SqlTransaction _tran = _cnn.BeginTransaction();
			cmd1.Transaction = _tran;

			int result;

			try
			{
				cmd1.ExecuteNonQuery();
				string tempString = "0000" + prodId;
				// Uses the same five-digit padding as DeleteIProd, so the file names written here
				// match the ones that method deletes.
				tempString = tempString.Substring(tempString.Length - 5);

				// 画像の保存
				string fileLocation = HttpContext.Current.Server.MapPath("/Shop/Images/Products/") + "ProdImg";
				// An empty FileName means no file was posted for that size, and the existing image
				// for that size is left untouched.
				if(imageS.FileName != string.Empty)
				{
					// Only the last three characters of the name are compared, ignoring case. For
					// example, photo.JPG passes, while photo.jpeg and photo.png throw. A name
					// shorter than three characters makes Substring throw
					// ArgumentOutOfRangeException, which also derives from ArgumentException and
					// so also yields -2.
					if( imageS.FileName.Substring(imageS.FileName.Length - 3).ToLower() != "jpg" )
						throw(new ArgumentException());
					// File.Delete does nothing when the file is absent, so the first upload for a
					// size does not fail here. The old file is removed before SaveAs writes the
					// new one.
					System.IO.File.Delete(fileLocation + "S_" + tempString + ".jpg");
					imageS.SaveAs(fileLocation + "S_" + tempString + ".jpg");
				}
				if(imageM.FileName != string.Empty)
				{
					if( imageM.FileName.Substring(imageM.FileName.Length - 3).ToLower() != "jpg" )
						throw(new ArgumentException());
					System.IO.File.Delete(fileLocation + "M_" + tempString + ".jpg");
					imageM.SaveAs(fileLocation + "M_" + tempString + ".jpg");
				}
				if(imageL.FileName != string.Empty)
				{
					if( imageL.FileName.Substring(imageL.FileName.Length - 3).ToLower() != "jpg" )
						throw(new ArgumentException());
					System.IO.File.Delete(fileLocation + "L_" + tempString + ".jpg");
					imageL.SaveAs(fileLocation + "L_" + tempString + ".jpg");
				}
				// An exception while saving a later size rolls back the row update. Images already
				// saved for earlier sizes remain on disk.
				_tran.Commit();
				result = 1;
			}
			catch(ArgumentException ae)
			{
				// This catch must stay ahead of the general one. It turns the extension check, and
				// any other ArgumentException, into -2, which keeps a bad file type distinct from
				// other failures (-1).
				string aee = ae.Message;
				_tran.Rollback();
				result = -2;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				_tran.Rollback();
				result = -1;
			}
			finally
			{
				_cnn.Close();
			}
			return result;
		}
		// 商品登録ストアドプロシージャ
		public int AddProduct(int indexId, string name, string description, int price, int discountPercent, bool absence, System.Web.HttpPostedFile imageS, System.Web.HttpPostedFile imageM, System.Web.HttpPostedFile imageL, int brandId, int weight, string stone)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_AddProduct", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			// The ReturnValue parameter receives the integer that the procedure RETURNs. That
			// value is used as the new product's id when naming its images.
			cmd1.Parameters.Add("RETURN_VALUE", System.Data.SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			cmd1.Parameters.Add(new SqlParameter("@IndexID", System.Data.SqlDbType.Int)).Value = indexId;
			cmd1.Parameters.Add(new SqlParameter("@Name", System.Data.SqlDbType.NVarChar, 40)).Value = name;
			cmd1.Parameters.Add(new SqlParameter("@Description", System.Data.SqlDbType.NText)).Value = description;
			cmd1.Parameters.Add(new SqlParameter("@Price", System.Data.SqlDbType.Money)).Value = price;
			cmd1.Parameters.Add(new SqlParameter("@DiscountPercent", System.Data.SqlDbType.Int)).Value = discountPercent;
			cmd1.Parameters.Add(new SqlParameter("@Absence", System.Data.SqlDbType.Bit)).Value = absence;
			cmd1.Parameters.Add(new SqlParameter("@BrandID", System.Data.SqlDbType.Int)).Value = brandId;
			cmd1.Parameters.Add(new SqlParameter("@Weight", System.Data.SqlDbType.Int)).Value = weight;
			cmd1.Parameters.Add(new SqlParameter("@Stone", System.Data.SqlDbType.NVarChar, 50)).Value = stone;
			_cnn.Open();
			SqlTransaction _tran = _cnn.BeginTransaction();
			cmd1.Transaction = _tran;
			int result;

			try 
			{
				cmd1.ExecuteNonQuery();
				// The return value is only readable after ExecuteNonQuery completes. It is read
				// before commit, so a later rollback discards the row, but files already saved
				// under that id remain.
				int prodId = Convert.ToInt32(cmd1.Parameters["RETURN_VALUE"].Value);
				string tempString = "0000" + prodId;
				tempString = tempString.Substring(tempString.Length - 5);

				// 画像の保存
				string fileLocation = HttpContext.Current.Server.MapPath("/Shop/Images/Products/") + "ProdImg";
				if(imageS.FileName != string.Empty)
				{
					if( imageS.FileName.Substring(imageS.FileName.Length - 3).ToLower() != "jpg" )
						throw(new ArgumentException());
					// Unlike UpdateProduct, no prior file is deleted before saving here.
					imageS.SaveAs(fileLocation + "S_" + tempString + ".jpg");
				}
				if(imageM.FileName != string.Empty)
				{
					if( imageM.FileName.Substring(imageM.FileName.Length - 3).ToLower() != "jpg" )
						throw(new ArgumentException());
					imageM.SaveAs(fileLocation + "M_" + tempString + ".jpg");
				}
				if(imageL.FileName != string.Empty)
				{
					if( imageL.FileName.Substring(imageL.FileName.Length - 3).ToLower() != "jpg" )
						throw(new ArgumentException());
					imageL.SaveAs(fileLocation + "L_" + tempString + ".jpg");
				}
				_tran.Commit();
				result = 1;
			}
			catch(ArgumentException ae)
			{
				string aee = ae.Message;
				// The -2 and -1 codes mean the same here as in UpdateProduct.
				_tran.Rollback();
				result = -2;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				_tran.Rollback();
				result = -1;
			}
			finally
			{
				_cnn.Close();
			}
			return result;
		}

		// ショッピングカートに商品追加ストアドプロシージャ　追加した商品のIDを返す。
		public int AddShoppingCart(string cartId, int quantity, int productid)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_AddShoppingCart", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			// The procedure's RETURN value becomes the method's result.
			cmd1.Parameters.Add("RETURN_VALUE", System.Data.SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			cmd1.Parameters.Add(new SqlParameter("@CartID", System.Data.SqlDbType.NVarChar, 50)).Value = cartId;
			cmd1.Parameters.Add(new SqlParameter("@Quantity", System.Data.SqlDbType.Int)).Value = quantity;
			cmd1.Parameters.Add(new SqlParameter("@ProductID", System.Data.SqlDbType.Int)).Value = productid;
			_cnn.Open();
			int result;
			try 
			{
				cmd1.ExecuteNonQuery();
				// The return value is converted to an int here. If execution throws, the method
				// returns -1 instead.
				result = Convert.ToInt32(cmd1.Parameters["RETURN_VALUE"].Value);
			}
			catch(Exception e)
			{
				string ee = e.Message;
				result = -1;
			}
			finally
			{
				_cnn.Close();
			}
			return result;
		}

		// ショッピングカートにオプション情報を追加するストアドプロシージャ
		public int AddShoppingCartOption(int shopCartId, int optionId)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_AddShoppingCartOption", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			// Each call links one option id to one cart row, so attaching several options takes
			// one call per option.
			cmd1.Parameters.Add(new SqlParameter("@ShopCartID", System.Data.SqlDbType.Int)).Value = shopCartId;
			cmd1.Parameters.Add(new SqlParameter("@OptionID", System.Data.SqlDbType.Int)).Value = optionId;
			_cnn.Open();
			int result;
			try 
			{
				cmd1.ExecuteNonQuery();
				result = 1;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				result = -1;
			}
			finally
			{
				_cnn.Close();
			}
			return result;
		}

		// ブラウザのクッキー（セッション）からカートIDを取得 無かったら生成してクッキー（セッション）に登録。
		public string GetShoppingCartId()
		{
			// The cart id is chosen in this order: the signed-in user's name first, then an
			// existing Shop_CartID cookie, and only then a new GUID. After sign-in, the user name
			// replaces the cookie's GUID as the cart id.
			HttpContext context = HttpContext.Current;
			if(context.User.Identity.Name != "")
				return context.User.Identity.Name;
			else if(context.Request.Cookies["Shop_CartID"] != null)
				return context.Request.Cookies["Shop_CartID"].Value;
			else
			{
				// A GUID string is 36 characters long, which fits the NVarChar(50) @CartID
				// parameter used by AddShoppingCart. No expiry is set on the cookie.
				Guid cartId = Guid.NewGuid();
				context.Response.Cookies["Shop_CartID"].Value = cartId.ToString();
				return cartId.ToString();
			}
		}


		// Daltavan追加ストアドプロシージャ
		public SqlDataReader GetDaltavanImageInfo(string kind)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_GetDaltavanImageInfo", _cnn);
			// Kind is sent as a single fixed-length Char(1) character.
			cmd1.Parameters.Add(new SqlParameter("@Kind", System.Data.SqlDbType.Char, 1 )).Value = kind;
			cmd1.CommandType = CommandType.StoredProcedure;
			_cnn.Open();
			SqlDataReader _dr = cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection);
			return _dr;
		}


		// Daltavan追加ストアドプロシージャ
		public int UpdateDaltavanGenerated(int prodId , string kind, string imageTail)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_UpdateDaltavanGenerated", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			// The product id goes in as @ID. The method returns 1 or -1 like the other writes.
			cmd1.Parameters.Add(new SqlParameter("@ID", System.Data.SqlDbType.Int)).Value = prodId;
			cmd1.Parameters.Add(new SqlParameter("@Kind", System.Data.SqlDbType.Char, 1 )).Value = kind;
			// @ImageTail is fixed-length Char(18), so a shorter value is padded with spaces.
			cmd1.Parameters.Add(new SqlParameter("@ImageTail", System.Data.SqlDbType.Char,18)).Value = imageTail;
			_cnn.Open();
			int result;
			try 
			{
				cmd1.ExecuteNonQuery();
				result = 1;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				result = -1;
			}
			finally
			{
				_cnn.Close();
			}
			return result;
		}


		// Daltavan追加ストアドプロシージャ
		public int SaveDaltavanImageInfo(string kind , string appendString , int stringPlace
			, string stringColor , string stringFont , int stringSize , string overImage
			, int overCoordX , int overCoordY , int overRotate , int overAlpha , int overPercent
			, int overStringPosX , int overStringPosY , bool overStringHAuto , bool overStringVAuto
			, int originalSize)
		{
			SqlConnection _cnn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand cmd1 = new SqlCommand("Shop_SaveDaltavanImageInfo", _cnn);
			cmd1.CommandType = CommandType.StoredProcedure;
			// Seventeen arguments map one to one onto the procedure's parameters. Their names are
			// lower camel case here and must match the procedure exactly. The string values are
			// sent as non-Unicode VarChar.
			cmd1.Parameters.Add(new SqlParameter("@kind", System.Data.SqlDbType.Char, 1 )).Value = kind;
			cmd1.Parameters.Add(new SqlParameter("@appendString", System.Data.SqlDbType.VarChar,50)).Value = appendString;
			cmd1.Parameters.Add(new SqlParameter("@stringPlace", System.Data.SqlDbType.Int)).Value = stringPlace;
			cmd1.Parameters.Add(new SqlParameter("@stringColor", System.Data.SqlDbType.VarChar,30)).Value = stringColor;
			cmd1.Parameters.Add(new SqlParameter("@stringFont", System.Data.SqlDbType.VarChar,50)).Value = stringFont;
			cmd1.Parameters.Add(new SqlParameter("@stringSize", System.Data.SqlDbType.Int)).Value = stringSize;
			cmd1.Parameters.Add(new SqlParameter("@overImage", System.Data.SqlDbType.VarChar,50)).Value = overImage;
			cmd1.Parameters.Add(new SqlParameter("@overCoordX", System.Data.SqlDbType.Int)).Value = overCoordX;
			cmd1.Parameters.Add(new SqlParameter("@overCoordY", System.Data.SqlDbType.Int)).Value = overCoordY;
			cmd1.Parameters.Add(new SqlParameter("@overRotate", System.Data.SqlDbType.Int)).Value = overRotate;
			cmd1.Parameters.Add(new SqlParameter("@overAlpha", System.Data.SqlDbType.Int)).Value = overAlpha;
			cmd1.Parameters.Add(new SqlParameter("@overPercent", System.Data.SqlDbType.Int)).Value = overPercent;
			cmd1.Parameters.Add(new SqlParameter("@overStringPosX", System.Data.SqlDbType.Int)).Value = overStringPosX;
			cmd1.Parameters.Add(new SqlParameter("@overStringPosY", System.Data.SqlDbType.Int)).Value = overStringPosY;
			// The two Auto flags are sent as Bit, where true becomes 1 and false becomes 0.
			cmd1.Parameters.Add(new SqlParameter("@overStringHAuto", System.Data.SqlDbType.Bit)).Value = overStringHAuto;
			cmd1.Parameters.Add(new SqlParameter("@overStringVAuto", System.Data.SqlDbType.Bit)).Value = overStringVAuto;
			cmd1.Parameters.Add(new SqlParameter("@originalSize", System.Data.SqlDbType.Int)).Value = originalSize;
			_cnn.Open();
			int result;
			try 
			{
				// As with the other writes, the method returns 1 unless ExecuteNonQuery throws, in
				// which case it returns -1.
				cmd1.ExecuteNonQuery();
				result = 1;
			}
			catch(Exception e)
			{
				string ee = e.Message;
				result = -1;
			}
			finally
			{
				_cnn.Close();
			}
			return result;
		}
	}
}
