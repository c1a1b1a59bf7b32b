/*
 * COM+ component whose single method runs in a required transaction and completes automatically on
 * return.
 */
using System.EnterpriseServices;

namespace ServicedComponents{
	[Transaction(TransactionOption.Required)]
	public class BasicDemo : ServicedComponent{
		
		public BasicDemo(){}
		
		[AutoComplete]
		public string DoWork(){
			return "COM+ 메소드 호출!  ";
		}
	}
}
