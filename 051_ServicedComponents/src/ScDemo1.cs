/*
 * Combines construction strings, just-in-time activation, object pooling and a required
 * transaction in one COM+ class, tracing each callback so their order can be watched; HelloTest
 * builds a greeting from the caller's name.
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
	public class ScDemo1 : ServicedComponent{
		public ScDemo1(){
			System.Diagnostics.Trace.WriteLine("Default Object construction");
		}
		
		/// <summary>
		/// The configured string reaches this override but is only traced, not kept.
		/// </summary>
		protected override void Construct(string constructString){
			System.Diagnostics.Trace.WriteLine("ScDemo1 : Construct(string constructString)");	
		}
		
		protected override void Activate(){
			System.Diagnostics.Trace.WriteLine("ScDemo1 : Activate()");		
		}
		
		protected override void Deactivate(){
			System.Diagnostics.Trace.WriteLine("ScDemo1 : Deactivate()");
		}

		protected override bool CanBePooled(){
			System.Diagnostics.Trace.WriteLine("ScDemo1 : CanBePooled()");
			return true;			
		}
		
		/// <summary>
		/// Completes or aborts the transaction depending on whether the call throws, then
		/// deactivates the object.
		/// </summary>
		[AutoComplete]
		public string HelloTest(string userName){
			System.Diagnostics.Trace.WriteLine("ScDemo1 : HelloTest(string userName)");
			// A null userName concatenates as an empty string, leaving only the suffix.
			string returnString = userName+"님 안녕하세요?" ;
			return returnString;
		}
	}
}
