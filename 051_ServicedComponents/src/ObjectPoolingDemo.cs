/*
 * Traces the lifecycle of a pooled, just-in-time-activated COM+ object that keeps one to five
 * instances and waits up to 30 milliseconds to create one.
 */
using System.EnterpriseServices;
using System.Diagnostics;

namespace ServicedComponents
{
	[JustInTimeActivation(true),ObjectPooling(MinPoolSize=1,MaxPoolSize=5,CreationTimeout=30)]
	public class ObjectPoolingDemo : ServicedComponent{
		
		public ObjectPoolingDemo(){
			Trace.WriteLine("클레스 생성자 : ObjectPoolingDemo()");
		}
		
		protected override void Activate(){
			Trace.WriteLine("Activate()");
		}
		
		protected override void Deactivate(){
			Trace.WriteLine("Deactivate()");
		}

		/// <summary>
		/// Returning true lets a deactivated instance go back to the pool instead of being
		/// destroyed.
		/// </summary>
		protected override bool CanBePooled(){
			Trace.WriteLine("CanBePooled()");
			return true;
		}
		
		[AutoComplete]
		public void ObjectPoolingTest(){
			Trace.WriteLine("ObjectPoolingTest()");
		}
	}
}
