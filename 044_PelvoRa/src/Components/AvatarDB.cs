/*
 * Data access for the avatar catalogue and for users' chosen items. Each method creates its own
 * SqlConnection from the connectionString app setting. Every returned SqlDataReader is opened with
 * CommandBehavior.CloseConnection, so the caller must close the reader, and closing it also closes
 * the connection. AddItem, UpdateItem and DeleteItem keep three kinds of rows in step inside one
 * transaction: the item row, its position maps in AvatarPositionMaps, and its layer images in
 * AvatarItemImages. They also write or delete the matching .gif files under /Avatar/ImageSource.
 * Image layers 20–29 mark the back image and every other layer the front.
 */
using System;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace PelvoRa.Components
{
	/// <summary>
	/// This class implements all methods needed to access the database for our application
	/// </summary>



	public class AvatarDB
	{
		/// <summary>
		/// Returns every position definition. The caller owns the reader, and closing it also
		/// closes the connection.
		/// </summary>
		public SqlDataReader GetPositions() 
		{
			string cmdString = "select PositionID, Description, ExclusiveCircumference from AvatarPositionDef";

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Returns each category's ID and Subject. Reader ownership is the same as in GetPositions.
		/// </summary>
		public SqlDataReader GetCategory() 
		{
			string cmdString = "select ID, Subject from AvatarCategory";

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Creates a new item through UpdateAvatarItems, maps it to each selected position in
		/// depPosIds, and records up to two images, all in one transaction. Returns the new item ID
		/// taken from the procedure's return value, or -1 when any step throws and the transaction
		/// is rolled back. Selected depPosIds values must parse as integers. A null frontImage or
		/// backImage throws inside the try and so also yields -1.
		/// </summary>
		public int AddItem(string itemName, int positionId, ListItemCollection depPosIds, int categoryId,int cost, string thumbnailImage, int sex, HtmlInputFile frontImage, int frontLayer, HtmlInputFile backImage, int backLayer)
		{
			SqlConnection conn = new SqlConnection( ConfigurationSettings.AppSettings["connectionString"] );

			SqlCommand parentCom = new SqlCommand("UpdateAvatarItems", conn );
			parentCom.CommandType = CommandType.StoredProcedure;

			// Add Parameters to SPROC //
			parentCom.Parameters.Add( "RETURN_VALUE", SqlDbType.Int );
			// The procedure's RETURN value is read back after execution and becomes the item ID.
			parentCom.Parameters["RETURN_VALUE"].Direction = ParameterDirection.ReturnValue;

			SqlParameter parameterItemID = new SqlParameter("@ID", SqlDbType.Int, 4 );
			// AddItem passes -1 here, where UpdateItem passes an existing ID; the ID actually used
			// comes back in RETURN_VALUE.
			parameterItemID.Value = -1;
			parentCom.Parameters.Add( parameterItemID );

			SqlParameter parameterItemName = new SqlParameter( "@ItemName", SqlDbType.NVarChar, 50 );
			parameterItemName.Value = itemName;
			parentCom.Parameters.Add( parameterItemName );

			SqlParameter parameterPositionID = new SqlParameter( "@PositionID", SqlDbType.Int );
			parameterPositionID.Value = positionId;
			parentCom.Parameters.Add( parameterPositionID );

			SqlParameter parameterCategoryID = new SqlParameter( "@CategoryID", SqlDbType.Int );
			parameterCategoryID.Value = categoryId;
			parentCom.Parameters.Add( parameterCategoryID );

			SqlParameter parameterCost = new SqlParameter( "@Cost", SqlDbType.Money );
			parameterCost.Value = cost;
			parentCom.Parameters.Add( parameterCost );

			SqlParameter parameterSex = new SqlParameter( "@Sex", SqlDbType.TinyInt );
			parameterSex.Value = sex;
			parentCom.Parameters.Add( parameterSex );

			SqlParameter parameterThumbnailImage = new SqlParameter( "@ThumbnailImage", SqlDbType.VarChar, 150 );
			parameterThumbnailImage.Value = thumbnailImage;
			parentCom.Parameters.Add( parameterThumbnailImage );

			string childCmdString = "insert into AvatarPositionMaps (PositionID, AccessoryID) ";
			childCmdString += "VALUES (@PositionID, @AccessoryID)";
			// One command is reused for every selected position, and its parameters are cleared
			// and rebuilt on each pass.
			SqlCommand childCom = new SqlCommand( childCmdString, conn );

			string imageCmdString = "INSERT INTO [AvatarItemImages] ";
			imageCmdString += "([ItemID], [LayerNum], [ImageName]) ";
			imageCmdString += "VALUES ";
			imageCmdString += "(@ItemID, @LayerNum, @ImageName)";
			SqlCommand imageCom = new SqlCommand( imageCmdString, conn );

			// Holds a placeholder until the procedure returns; it is replaced by the return value,
			// or by -1 on failure.
			int id = 1;		//item id

			conn.Open();
			// Every writing command must be enlisted in this transaction. SqlClient rejects a
			// command on a connection with a pending local transaction unless its Transaction is
			// set.
			SqlTransaction tran = conn.BeginTransaction();

			parentCom.Transaction = tran;
			childCom.Transaction = tran;
			imageCom.Transaction = tran;

			try
			{
				parentCom.ExecuteNonQuery();

				// This must be read after ExecuteNonQuery. The map and image rows below use this
				// ID as their AccessoryID and ItemID.
				id = Convert.ToInt32( parentCom.Parameters["RETURN_VALUE"].Value );
	
				foreach(ListItem itemListItem in depPosIds)
				{
					// Only checked entries become map rows, so an empty or wholly unselected list
					// adds none.
					if( itemListItem.Selected == true )
					{
						childCom.Parameters.Clear();

						SqlParameter childParameterPositionID = new SqlParameter( "@PositionID", SqlDbType.Int );
						childParameterPositionID.Value = int.Parse( itemListItem.Value );
						childCom.Parameters.Add( childParameterPositionID );

						SqlParameter childParameterAccessoryID = new SqlParameter( "@AccessoryID", SqlDbType.Int );
						childParameterAccessoryID.Value = id;
						childCom.Parameters.Add( childParameterAccessoryID );

						childCom.ExecuteNonQuery();
					}
				}

				// A file counts as posted only when the control received one and its file name is
				// not blank.
				bool isFrontImagePosted = ( frontImage.PostedFile != null ) && ( frontImage.PostedFile.FileName.Trim() != "" );
				bool isBackImagePosted = ( backImage.PostedFile != null ) && ( backImage.PostedFile.FileName.Trim() != "" );

				string frontImageSource = string.Empty;
				string backImageSource = string.Empty;
				
				if( isFrontImagePosted )
				{
					imageCom.Parameters.Add( new SqlParameter( "@ItemID", SqlDbType.Int ) ).Value = id;
					// Rounds the position down to its tens. For example, positionId 34 gives 30,
					// so the layer becomes frontLayer + 30 and the folder becomes Pos30.
					int position = ( positionId / 10 ) * 10;
					imageCom.Parameters.Add( new SqlParameter( "@LayerNum", SqlDbType.Int ) ).Value = frontLayer + position;
					string folderName = "/Avatar/ImageSource/Pos" + position;
					int count = 1;
					// Probes item1.gif, item2.gif and so on in the folder and takes the first name
					// with no file on disk. If item1 and item2 exist, item3.gif is chosen.
					while( true )
					{
						if( !System.IO.File.Exists( HttpContext.Current.Server.MapPath( folderName + "/item" + count + ".gif" ) ) )
						{
							frontImageSource = folderName + "/item" + count + ".gif";
							break;
						}
						count++;
					}
					imageCom.Parameters.Add( new SqlParameter( "@ImageName", SqlDbType.VarChar ) ).Value = frontImageSource;
					imageCom.ExecuteNonQuery();
				}
				
				if( isBackImagePosted )
				{
					// Drops any front parameters so the same insert command can run again with the
					// back values; on an empty collection this does nothing.
					imageCom.Parameters.Clear();

					imageCom.Parameters.Add( new SqlParameter( "@ItemID", SqlDbType.Int ) ).Value = id;
					// Back images always go in Pos10 with layer backLayer + 20, the range 20–29 that
					// UpdateItem and DeleteItem treat as the back.
					imageCom.Parameters.Add( new SqlParameter( "@LayerNum", SqlDbType.Int ) ).Value = backLayer + 20;
                    string folderName = "/Avatar/ImageSource/Pos10";
					int count = 1;
					while( true )
					{
						if( !System.IO.File.Exists( HttpContext.Current.Server.MapPath( folderName + "/item" + count + ".gif" ) ) )
						{
							backImageSource = folderName + "/item" + count + ".gif";
							break;
						}
						count++;
					}
					imageCom.Parameters.Add( new SqlParameter( "@ImageName", SqlDbType.VarChar ) ).Value = backImageSource;
					imageCom.ExecuteNonQuery();
				}

				// The files are written only after every insert has run. A SaveAs failure still
				// reaches the catch and rolls the rows back.
				if( isFrontImagePosted )
					frontImage.PostedFile.SaveAs( HttpContext.Current.Server.MapPath( frontImageSource ) );
				if( isBackImagePosted )
					backImage.PostedFile.SaveAs( HttpContext.Current.Server.MapPath( backImageSource ) );

				tran.Commit();
			}
			catch(Exception e)
			{
				string error = e.Message;
				id = -1;
				tran.Rollback();
			}
			finally
			{
				conn.Close();
			}
			return id;
		}

		/// <summary>
		/// Rewrites an existing item. The procedure receives the real ID, every position map is
		/// deleted and the selected ones reinserted, and the front and/or back image rows are
		/// replaced as updateFront and updateBack request. Returns 1 on success and -1 when any
		/// step throws and is rolled back; unlike AddItem, it does not return the item ID.
		/// </summary>
		public int UpdateItem(int id, string itemName, int positionId, ListItemCollection depPosIds, int categoryId,int cost, int sex, string thumbnailImage, bool updateFront, HtmlInputFile frontImage, int frontLayer, bool updateBack, HtmlInputFile backImage, int backLayer)
		{
			SqlConnection conn = new SqlConnection( ConfigurationSettings.AppSettings["connectionString"] );

			SqlCommand parentCom = new SqlCommand("UpdateAvatarItems", conn );
			parentCom.CommandType = CommandType.StoredProcedure;

			// Add Parameters to SPROC //
			parentCom.Parameters.Add( "RETURN_VALUE", SqlDbType.Int );
			parentCom.Parameters["RETURN_VALUE"].Direction = ParameterDirection.ReturnValue;

			SqlParameter parameterItemID = new SqlParameter("@ID", SqlDbType.Int, 4 );
			parameterItemID.Value = id;
			parentCom.Parameters.Add( parameterItemID );

			SqlParameter parameterItemName = new SqlParameter( "@ItemName", SqlDbType.NVarChar, 50 );
			parameterItemName.Value = itemName;
			parentCom.Parameters.Add( parameterItemName );

			SqlParameter parameterPositionID = new SqlParameter( "@PositionID", SqlDbType.Int );
			parameterPositionID.Value = positionId;
			parentCom.Parameters.Add( parameterPositionID );

			SqlParameter parameterCategoryID = new SqlParameter( "@CategoryID", SqlDbType.Int );
			parameterCategoryID.Value = categoryId;
			parentCom.Parameters.Add( parameterCategoryID );

			SqlParameter parameterCost = new SqlParameter( "@Cost", SqlDbType.Money );
			parameterCost.Value = cost;
			parentCom.Parameters.Add( parameterCost );

			SqlParameter parameterSex = new SqlParameter( "@Sex", SqlDbType.TinyInt );
			parameterSex.Value = sex;
			parentCom.Parameters.Add( parameterSex );

			SqlParameter parameterThumbnailImage = new SqlParameter( "@ThumbnailImage", SqlDbType.VarChar, 150 );
			parameterThumbnailImage.Value = thumbnailImage;
			parentCom.Parameters.Add( parameterThumbnailImage );

			// Deleting every map row for the item lets the reinsert loop leave exactly the
			// selected positions.
			string childCmdString = "delete from AvatarPositionMaps where AccessoryID=@AccessoryID";
			SqlCommand childCom = new SqlCommand( childCmdString, conn );
			childCom.Parameters.Add( new SqlParameter( "@AccessoryID", SqlDbType.Int, 4 ) ).Value = id;
			
			string childCmd2String = "insert into AvatarPositionMaps (PositionID, AccessoryID) ";
			childCmd2String += "VALUES (@PositionID, @AccessoryID)";
			SqlCommand childCom2 = new SqlCommand( childCmd2String, conn );

			string imageCmdString = "select ImageName, LayerNum from AvatarItemImages where ItemID=" + id;
			SqlCommand imageCom = new SqlCommand( imageCmdString, conn );
			string oldFrontImageFileName = string.Empty;
			string oldBackImageFileName = string.Empty;

			// This stays empty when neither flag is set, so no image rows are deleted and
			// image2Com is never run.
			string image2CmdString = string.Empty;

			// decide image2CmdString
			if( updateFront && updateBack )
				image2CmdString = "delete from AvatarItemImages where ItemID=@ItemID";
			else if( updateBack )
				image2CmdString = "delete from AvatarItemImages where ItemID=@ItemID and LayerNum>=20 and LayerNum<30";
			else if( updateFront )
				image2CmdString = "delete from AvatarItemImages where ItemID=@ItemID and not(LayerNum>=20 and LayerNum<30)";

			SqlCommand image2Com = new SqlCommand( image2CmdString, conn );
			image2Com.Parameters.Add( new SqlParameter( "@ItemID", SqlDbType.Int ) ).Value = id;

			string imageCmd2String = "INSERT INTO [AvatarItemImages] ";
			imageCmd2String += "([ItemID], [LayerNum], [ImageName]) ";
			imageCmd2String += "VALUES ";
			imageCmd2String += "(@ItemID, @LayerNum, @ImageName)";
			SqlCommand imageCom2 = new SqlCommand( imageCmd2String, conn );
			// 1 means success; the catch changes it to -1.
			int returnId = 1;

			conn.Open();

			// This reader runs before the transaction and is closed before BeginTransaction,
			// because the connection allows only one open reader at a time.
			SqlDataReader imageReader = imageCom.ExecuteReader();
			// A layer in 20–29 sets the old back name and any other layer sets the old front name.
			// If several rows fall on one side, the last row read wins.
			while( imageReader.Read() )
			{
				int layerIndex = (int)imageReader["LayerNum"];
				if( layerIndex >= 20 && layerIndex < 30 )		// if back position
					oldBackImageFileName = imageReader["ImageName"].ToString();
				else		// if front position
					oldFrontImageFileName = imageReader["ImageName"].ToString();
			}
			imageReader.Close();


			SqlTransaction tran = conn.BeginTransaction();

			parentCom.Transaction = tran;
			childCom2.Transaction = tran;
			imageCom2.Transaction = tran;
			image2Com.Transaction = tran;
			childCom.Transaction = tran;

			try
			{
				parentCom.ExecuteNonQuery();

				// Old maps are cleared before the loop reinserts them. With nothing selected, the
				// item ends up with no maps.
				childCom.ExecuteNonQuery();
				foreach(ListItem itemListItem in depPosIds)
				{
					if( itemListItem.Selected == true )
					{
						childCom2.Parameters.Clear();

						SqlParameter childParameterPositionID = new SqlParameter( "@PositionID", SqlDbType.Int );
						childParameterPositionID.Value = int.Parse( itemListItem.Value );
						childCom2.Parameters.Add( childParameterPositionID );

						SqlParameter childParameterAccessoryID = new SqlParameter( "@AccessoryID", SqlDbType.Int );
						childParameterAccessoryID.Value = id;
						childCom2.Parameters.Add( childParameterAccessoryID );

						childCom2.ExecuteNonQuery();
					}
				}

				// if there's any image to be updated.
				if( oldFrontImageFileName != string.Empty || oldBackImageFileName != string.Empty )
					if( image2CmdString != string.Empty )
						image2Com.ExecuteNonQuery();


				bool isFrontImagePosted = ( frontImage.PostedFile != null ) && ( frontImage.PostedFile.FileName.Trim() != "" );
				bool isBackImagePosted = ( backImage.PostedFile != null ) && ( backImage.PostedFile.FileName.Trim() != "" );

				string frontImageSource = string.Empty;
				string backImageSource = string.Empty;
				

				if( updateFront )
				{
					if( isFrontImagePosted )
					{
						imageCom2.Parameters.Add( new SqlParameter( "@ItemID", SqlDbType.Int ) ).Value = id;
						// Uses the same rounding as AddItem: positionId 57 gives layer frontLayer
						// + 50 and the folder Pos50.
						int position = ( positionId / 10 ) * 10;
						imageCom2.Parameters.Add( new SqlParameter( "@LayerNum", SqlDbType.Int ) ).Value = frontLayer + position;

						if( oldFrontImageFileName == string.Empty )		// old image not exists
						{
							string folderName = "/Avatar/ImageSource/Pos" + position;
							int count = 1;
							while( true )
							{
								if( !System.IO.File.Exists( HttpContext.Current.Server.MapPath( folderName + "/item" + count + ".gif" ) ) )
								{
									frontImageSource = folderName + "/item" + count + ".gif";
									break;
								}
								count++;
							}
						}
						else		// old images exist
						{
							// Reusing the old name keeps the image at the same path. The old file
							// is deleted below, and the upload is then saved under that name.
							frontImageSource = oldFrontImageFileName;
						}
						imageCom2.Parameters.Add( new SqlParameter( "@ImageName", SqlDbType.VarChar ) ).Value = frontImageSource;
						imageCom2.ExecuteNonQuery();
					}
				}
				
				if( updateBack )
				{
					if( isBackImagePosted )
					{
						// Removes front parameters that may have been added above, so the same
						// insert command can run again.
						imageCom2.Parameters.Clear();

						imageCom2.Parameters.Add( new SqlParameter( "@ItemID", SqlDbType.Int ) ).Value = id;
						imageCom2.Parameters.Add( new SqlParameter( "@LayerNum", SqlDbType.Int ) ).Value = backLayer + 20;

						if( oldBackImageFileName == string.Empty )		// old images not exist
						{
							string folderName = "/Avatar/ImageSource/Pos10";
							int count = 1;
							while( true )
							{
								if( !System.IO.File.Exists( HttpContext.Current.Server.MapPath( folderName + "/item" + count + ".gif" ) ) )
								{
									backImageSource = folderName + "/item" + count + ".gif";
									break;
								}
								count++;
							}
						}
						else		// old images exist
						{
							backImageSource = oldBackImageFileName;
						}

						imageCom2.Parameters.Add( new SqlParameter( "@ImageName", SqlDbType.VarChar ) ).Value = backImageSource;
						imageCom2.ExecuteNonQuery();
					}
				}

				// An old file is removed only for a side being updated and only if it exists on
				// disk, even when no new file was posted for that side.
				if( updateFront && oldFrontImageFileName != string.Empty && System.IO.File.Exists( HttpContext.Current.Server.MapPath( oldFrontImageFileName ) ) )
					System.IO.File.Delete( HttpContext.Current.Server.MapPath( oldFrontImageFileName ) );
				if( updateBack && oldBackImageFileName != string.Empty && System.IO.File.Exists( HttpContext.Current.Server.MapPath( oldBackImageFileName ) ) )
					System.IO.File.Delete( HttpContext.Current.Server.MapPath( oldBackImageFileName ) );

				// New files are saved last, after the old ones are deleted, so a reused name ends
				// up holding the new content.
				if( updateFront )
					if( isFrontImagePosted )
						frontImage.PostedFile.SaveAs( HttpContext.Current.Server.MapPath( frontImageSource ) );
				if( updateBack )
					if( isBackImagePosted )
						backImage.PostedFile.SaveAs( HttpContext.Current.Server.MapPath( backImageSource ) );

				tran.Commit();
			}
			catch(Exception e)
			{
				string error = e.Message;
				returnId = -1;
				tran.Rollback();
			}
			finally
			{
				conn.Close();
			}
			return returnId;
		}

		/// <summary>
		/// Deletes an item's image rows, its position maps and then its item row in one
		/// transaction, then deletes the front and back image files found beforehand. Returns 1 on
		/// success or -1 after a rollback.
		/// </summary>
		public int DeleteItem(int id)
		{
			string cmdString = "delete from AvatarItems where ID=@ID";

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand parentCom = new SqlCommand(cmdString, conn);
			parentCom.Parameters.Add( new SqlParameter( "@ID", SqlDbType.Int, 4 ) ).Value = id;

			string childCmdString = "delete from AvatarPositionMaps where AccessoryID=" + id;
			SqlCommand childCom = new SqlCommand(childCmdString, conn);

			string imageCmdString = "select ImageName, LayerNum from AvatarItemImages where ItemID=" + id;
			SqlCommand imageCom = new SqlCommand( imageCmdString, conn );
			string oldFrontImageFileName = string.Empty;
			string oldBackImageFileName = string.Empty;

			string imageCmd2String = "delete from AvatarItemImages where ItemID=" + id;
			SqlCommand imageCom2 = new SqlCommand( imageCmd2String, conn );
			
			conn.Open();

			// As in UpdateItem, the file names are read and the reader is closed before the
			// transaction begins.
			SqlDataReader imageReader = imageCom.ExecuteReader();
			while( imageReader.Read() )
			{
				// The same layer rule applies: 20–29 is the back and anything else the front. Only
				// the last name read for each side is kept.
				int layerIndex = (int)imageReader["LayerNum"];
				if( layerIndex >= 20 && layerIndex < 30 )		// if back position
					oldBackImageFileName = imageReader["ImageName"].ToString();
				else		// if front position
					oldFrontImageFileName = imageReader["ImageName"].ToString();
			}
			imageReader.Close();


			SqlTransaction tran = conn.BeginTransaction();

			parentCom.Transaction = tran;
			imageCom2.Transaction = tran;
			childCom.Transaction = tran;

			int returnId = 1;

			try
			{
				// Rows keyed by this item's ID in AvatarItemImages and AvatarPositionMaps are
				// removed before the AvatarItems row itself.
				imageCom2.ExecuteNonQuery();
				childCom.ExecuteNonQuery();
				parentCom.ExecuteNonQuery();

				// Each file is deleted only if a name was found and the file is present on disk.
				if( oldFrontImageFileName != string.Empty && System.IO.File.Exists( HttpContext.Current.Server.MapPath( oldFrontImageFileName ) ) )
					System.IO.File.Delete( HttpContext.Current.Server.MapPath( oldFrontImageFileName ) );
				if( oldBackImageFileName != string.Empty && System.IO.File.Exists( HttpContext.Current.Server.MapPath( oldBackImageFileName ) ) )
					System.IO.File.Delete( HttpContext.Current.Server.MapPath( oldBackImageFileName ) );

				tran.Commit();
			}
			catch(Exception e)
			{
				string error = e.Message;
				returnId = -1;
				tran.Rollback();
			}
			finally
			{
				conn.Close();
			}
			return returnId;
		}

		/// <summary>
		/// Returns all items. orderBy is appended as an ORDER BY clause only when it is non-empty
		/// and made solely of word characters, whitespace, commas, dots and square brackets. For
		/// example, "Cost desc, ItemName" is appended, while "Cost;" is ignored and the rows come
		/// back unsorted.
		/// </summary>
		public SqlDataReader GetItems( string orderBy )
		{
			string cmdString = "select * from AvatarItems";
			if( orderBy != null && orderBy != string.Empty && System.Text.RegularExpressions.Regex.IsMatch( orderBy, @"^[\w\s,\.\[\]]+$" ) )
				cmdString += " order by " + orderBy;

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Returns every item column for one category; the int argument is formatted straight into
		/// the SQL text.
		/// </summary>
		public SqlDataReader GetItemsWhereCategory( int categoryId )
		{
			string cmdString = "select * from AvatarItems where CategoryID=" + categoryId;

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Fills one DataSet with two tables by running the same adapter twice with different
		/// command text. The adapter opens and closes the connection itself. Tables[0] holds
		/// AvatarItems and Tables[1] holds AvatarItemImages.
		/// </summary>
		public DataSet GetAllItems()
		{
			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);

			string cmdString = "select * from AvatarItems";
			SqlDataAdapter adapter = new SqlDataAdapter(cmdString, conn);

			DataSet ds = new DataSet();
			adapter.Fill(ds, "AvatarItems");

			adapter.SelectCommand.CommandText = "select * from AvatarItemImages";
			adapter.Fill(ds,"AvatarItemImages");

			ds.Tables[0].TableName = "AvatarItems";
			ds.Tables[1].TableName = "AvatarItemImages";

			return ds;
		}

		/// <summary>
		/// Returns the AvatarPositionAction rows for one position ID.
		/// </summary>
		public SqlDataReader GetPositionAction( int id )
		{
			string cmdString = "select * from AvatarPositionAction where PositionID=" + id;

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Returns the positions an item is mapped to, that is, the AvatarPositionMaps rows whose
		/// AccessoryID is id, as AddItem and UpdateItem write them.
		/// </summary>
		public SqlDataReader GetDependedPositions( int id )
		{
			string cmdString = "select PositionID from AvatarPositionMaps where AccessoryID=" + id;

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Reverse lookup of GetDependedPositions: returns the AccessoryIDs mapped to position id.
		/// </summary>
		public SqlDataReader GetDependPositions( int id )
		{
			string cmdString = "select AccessoryID from AvatarPositionMaps where PositionID=" + id;

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Returns each image layer and file name of one item, as AddItem and UpdateItem insert
		/// them.
		/// </summary>
		public SqlDataReader GetItemImages( int id )
		{
			string cmdString = "select LayerNum, ImageName from AvatarItemImages where ItemID=" + id;

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Returns the UserAvatar rows of one user. The reader closes the connection when the
		/// caller closes it.
		/// </summary>
		public SqlDataReader GetUserItems( string userId )
		{
			string cmdString = "select UserID, ItemID from UserAvatar where UserID=@UserID";

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);
			com.Parameters.Add( new SqlParameter( "@UserID", SqlDbType.VarChar, 12 ) ).Value = userId;

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Removes every UserAvatar row of the user without a transaction; if the user has no rows,
		/// it changes nothing.
		/// </summary>
		public void DeleteUserItems( string userId )
		{
			string cmdString = "delete from UserAvatar where UserID=@UserID";

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);
			com.Parameters.Add( new SqlParameter( "@UserID", SqlDbType.VarChar, 12 ) ).Value = userId;

			conn.Open();
			com.ExecuteNonQuery();
			conn.Close();
		}

		/// <summary>
		/// Adds one UserAvatar row. id arrives as a string but feeds an Int parameter, so it must
		/// hold integer text or the command fails when executed.
		/// </summary>
		public void InsertUserItem( string userId, string id )
		{
			string cmdString = "insert into UserAvatar (UserID, ItemID) values(@UserID, @ItemID)";

			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand(cmdString, conn);
			com.Parameters.Add( new SqlParameter( "@UserID", SqlDbType.VarChar, 12 ) ).Value = userId;
			com.Parameters.Add( new SqlParameter( "@ItemID", SqlDbType.Int ) ).Value = id;

			conn.Open();
			com.ExecuteNonQuery();
			conn.Close();
		}

		/// <summary>
		/// Runs the GetUserAvatar procedure for one user and returns its reader.
		/// </summary>
		public SqlDataReader GetUserAvater(string userId)
		{
			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand("GetUserAvatar", conn);
			com.CommandType = CommandType.StoredProcedure;

			com.Parameters.Add( new SqlParameter("@UserID",SqlDbType.VarChar,12)).Value = userId;

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Runs the parameterless GetDefaultAvatar procedure and returns its reader.
		/// </summary>
		public SqlDataReader GetDefaultAvatar()
		{
			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand("GetDefaultAvatar", conn);
			com.CommandType = CommandType.StoredProcedure;

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Runs the parameterless GetAvatarExpression procedure and returns its reader.
		/// </summary>
		public SqlDataReader GetAvatarExpression()
		{
			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand("GetAvatarExpression", conn);
			com.CommandType = CommandType.StoredProcedure;

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}

		/// <summary>
		/// Runs GetAvatarExpressionItem for one ID and returns its reader.
		/// </summary>
		public SqlDataReader GetAvatarExpressionItem( int id )
		{
			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand com = new SqlCommand("GetAvatarExpressionItem", conn);
			com.CommandType = CommandType.StoredProcedure;
			com.Parameters.Add( new SqlParameter( "@ID", SqlDbType.Int ) ).Value = id;

			conn.Open();
			SqlDataReader dr = com.ExecuteReader(CommandBehavior.CloseConnection);

			return dr;
		}
	}
}
