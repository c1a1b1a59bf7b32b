/*
 * Parses a configuration section into a Hashtable that maps each <defination> element's name
 * attribute to a ConfigInfo, which Daltavan's name-based constructor reads. Each definition takes
 * its base-dir, image-name-head and daltavan-dir-name attributes and starts with all three formats
 * set to "gif". An <imageFormat> child may override the formats through its large, middle and
 * small attributes. The <add> entries under a <kind> child become Kind objects with name and
 * simpler values.
 */
using System.Web;
using System.Drawing.Imaging;
using System.Collections;
using System.Configuration;
using System.Xml;

namespace MyWebLibs.Daltavan
{
	//this <Kind> and <daltavanConfiguration> class is for asp.net Framework
	public class DaltavanConfiguration : IConfigurationSectionHandler 
	{
		public struct ConfigInfo
		{
			public string BaseDir;
			public string ImageNameHead;
			public string DaltavanDirName;
			public string ImageFormatL;
			public string ImageFormatM;
			public string ImageFormatS;
			public ArrayList Kinds;
		}

		public object Create(
		  object parent,
		  object configContext,
		  XmlNode section
		)
		{
			Hashtable daltavanDefs = new Hashtable();		// <-리턴될 객체
			XmlNode aNode;
			foreach(XmlNode configScetion in section.ChildNodes)
			{
				aNode = configScetion;
				// Child nodes with any other name are skipped.
				if(aNode.Name == "defination")
				{
					
					ConfigInfo defCInfo = new ConfigInfo();		// (1) 1 Definition block 
					// A missing attribute makes the indexer return null, and reading Value then
					// throws, failing the whole section.
					defCInfo.BaseDir		= ((XmlNode)aNode.Attributes["base-dir"]).Value;
					defCInfo.ImageNameHead	= ((XmlNode)aNode.Attributes["image-name-head"]).Value;
					defCInfo.DaltavanDirName=((XmlNode)aNode.Attributes["daltavan-dir-name"]).Value;
					defCInfo.ImageFormatL	= "gif";
					defCInfo.ImageFormatM	= "gif";
					defCInfo.ImageFormatS	= "gif";
					foreach(XmlNode daltavanBlock in aNode.ChildNodes)
					{
						/**		
						 * <defination>
						 *		<kind>
						 *		<FormatOfImage>
						 */
						if(daltavanBlock.Name == "kind")
						{
							// Each <kind> block replaces the list, so only the last one counts.
							// Without any <kind> block, Kinds stays null.
							defCInfo.Kinds = new ArrayList();			// (1).1 종목에 대한 정보의 배열
							foreach(XmlNode kindNode in daltavanBlock.ChildNodes)
							{
								if(kindNode.Name == "add")				// (1).1.1 종목
								{
									Kind kind = new Kind();
									kind.Nmae		= ((XmlNode)kindNode.Attributes["name"]).Value;
									kind.Simpler	= ((XmlNode)kindNode.Attributes["simpler"]).Value;

									defCInfo.Kinds.Add(kind);
								}
							}
						}
						else if(daltavanBlock.Name == "imageFormat")		// (1).2 이미지 포맷 
						{
							defCInfo.ImageFormatL = ((XmlNode)daltavanBlock.Attributes["large"]).Value;
							defCInfo.ImageFormatM = ((XmlNode)daltavanBlock.Attributes["middle"]).Value;
							defCInfo.ImageFormatS = ((XmlNode)daltavanBlock.Attributes["small"]).Value;
						}						
					}
					
					// A repeated definition name overwrites the earlier entry.
					daltavanDefs[((XmlNode)aNode.Attributes["name"]).Value] = defCInfo;			// (3) 리턴될 object
				}
			}
			return daltavanDefs;
		}
	}

}
