/*
 * A COM+ serviced component that runs each call in a required transaction with just-in-time
 * activation; its lifecycle overrides only write trace messages, and HelloTest returns a greeting
 * built from the given name.
 */
using System;
using System.EnterpriseServices;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace ServicedComponents
{
    //Enable Object Construction
    [ConstructionEnabled(Enabled = true, Default = "Defult Construct String")]
    // Attribute to specify that 
    // Class library managed by COM+
    [Transaction(TransactionOption.Required)]
    [JustInTimeActivation(true)]
    [ClassInterface(ClassInterfaceType.AutoDispatch)]
    public class ScDemo : ServicedComponent
    {
        public ScDemo()
        {
            Trace.WriteLine("Default Object construction");
        }
        /// <summary>
        /// COM+ passes in the configured construct string, or the attribute's default, after
        /// construction; the string is not used here.
        /// </summary>
        protected override void Construct(string constructString)
        {
            Trace.WriteLine("Construct(string constructString)");
        }
        protected override void Activate()
        {
            Trace.WriteLine("Activate()1111111");
        }
        protected override void Deactivate()
        {
            Trace.WriteLine("Deactivate()");
        }
        protected override bool CanBePooled()
        {
            Trace.WriteLine("CanBePooled()");
            return true;
        }
        /// <summary>
        /// On a normal return COM+ marks the call done, so the transaction commits and the object
        /// is deactivated; an exception aborts it.
        /// </summary>
        [AutoComplete()]
        public string HelloTest(string userName)
        {
            Trace.WriteLine("HelloTest(string userName)");
            string sMsg = userName + "님 안녕하세요?";
            return (sMsg);


        }
    }
}
