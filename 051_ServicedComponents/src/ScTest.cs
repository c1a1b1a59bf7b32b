/*
 * Has the same configuration and traced lifecycle as a pooled, transactional,
 * just-in-time-activated COM+ class, but HelloTest signals completion itself through ContextUtil
 * instead of an AutoComplete attribute.
 */
using System;
using System.EnterpriseServices;

namespace ServicedComponents
{
	[ConstructionEnabled(Enabled=true,Default="Defult Construct String") ]
	[JustInTimeActivation(true)]
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch)]
	[Transaction(TransactionOption.Required)]
	[ObjectPooling(MinPoolSize=1,MaxPoolSize=5)]
	public class ScTest : ServicedComponent{
		public ScTest(){
			System.Diagnostics.Trace.WriteLine("Default Object construction");
		}

		protected override void Construct(string constructString){
			System.Diagnostics.Trace.WriteLine("Construct(string constructString)");	
		}

		protected override void Activate(){
			System.Diagnostics.Trace.WriteLine("Activate()");		
		}

		protected override void Deactivate(){
			System.Diagnostics.Trace.WriteLine("Deactivate()");
		}

		protected override bool CanBePooled(){
			System.Diagnostics.Trace.WriteLine("CanBePooled()");
			return true;			
		}

		public string HelloTest(string userName){
			System.Diagnostics.Trace.WriteLine("HelloTest(string userName)");
			string returnString = userName+"님 안녕하세요?" ;

			// Setting the done bit makes COM+ deactivate the object after this call returns;
			// without it, the instance would stay active between calls and would not go back to
			// the pool.
			ContextUtil.DeactivateOnReturn = true; //self-done

			return returnString;
		}

	}
}
