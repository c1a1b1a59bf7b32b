/*
 * COM+ component that stores the construction string configured for it, or the attribute's default
 * if none is set, and hands it back to callers.
 */
using System.EnterpriseServices;


namespace ServicedComponents
{
	[ConstructionEnabled(Enabled=true,Default="기본 구성 문자열") ]
	public class ConstructDemo : ServicedComponent{
		
		private string _constructString;
		
		public ConstructDemo(){}
		
		protected override void Construct(string constructString){
			_constructString = constructString;
		}
		
		public string getConstructString(){
			return _constructString;
		}
	}
}
