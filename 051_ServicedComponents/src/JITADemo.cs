/*
 * Traces the just-in-time activation lifecycle: the constructor runs, then Activate before a call,
 * then Deactivate once AutoComplete marks the call done.
 */
using System.EnterpriseServices;
using System.Diagnostics;

namespace ServicedComponents
{
	[JustInTimeActivation(true)]
	public class JITADemo : ServicedComponent{
		
		public JITADemo(){
			Trace.WriteLine("클레스 생성자 : JITADemo()");
		}
		protected override void Activate(){
			Trace.WriteLine("Activate()");
		}
		
		protected override void Deactivate(){
			Trace.WriteLine("Deactivate()");
		}
		
		[AutoComplete]
		public void JITATest(){
			Trace.WriteLine("JITATest()");
		}
	}
}
