/*
 * Holds one group id and the ordered list of ids parsed for it. The constructor adds the first id,
 * so Count starts at one. The class is serializable so the groups can sit in ViewState.
 */
namespace PelvoRa.NewStudy.Lacture
{
	using System;
	using System.Web;
	using System.Collections;

	[Serializable]
	public sealed class GroupInfo{
		int _groupId;
		ArrayList _ids;

		public int Count{
			get{return _ids.Count;}
		}

		public ArrayList IDs{
			get{return _ids;}
		}

		public int GroupID{
			get{return _groupId;}
		}

		public GroupInfo(int groupId,int id){
			_groupId = groupId;
			_ids = new ArrayList();
			_ids.Add(id);
		}

		public void AddId(int id){
			_ids.Add(id);
		}

	}
}
