// Stands in for System.EnterpriseServices.ContextUtil (the COM+ object context), which throws NotImplementedException
// under Mono. The context of the running call holds the done and consistent bits that SetComplete, SetAbort and
// DeactivateOnReturn set, and the call's transaction as System.Transactions' ambient transaction, so that a SqlClient
// connection opened in the call enlists in it. Built into the stand-in assembly and, with the framework's
// TransactionOption, into 052_WebServices.
using System;
using System.Runtime.InteropServices;
using System.Transactions;

namespace System.EnterpriseServices
{
	public sealed class ContextUtil
	{
		private ContextUtil()
		{
		}

		public static void SetComplete()
		{
			ObjectContext context = ObjectContext.Get();
			context.Done = true;
			context.Consistent = true;
		}

		public static void SetAbort()
		{
			ObjectContext context = ObjectContext.Get();
			context.Done = true;
			context.Consistent = false;
		}

		public static bool DeactivateOnReturn
		{
			get { return ObjectContext.Get().Done; }
			set { ObjectContext.Get().Done = value; }
		}
	}

	/// <summary>
	/// The context of one activation: its transaction (COM+ starts one for Required when the caller has none and for
	/// RequiresNew, joins the caller's for Required and Supported) and the bits its calls set.
	/// </summary>
	internal sealed class ObjectContext
	{
		[ThreadStatic]
		private static ObjectContext current;

		internal bool Done;
		internal bool Consistent = true;
		private Transaction transaction;
		private bool root;
		private ObjectContext outer;
		private Transaction outerTransaction;

		internal ObjectContext(TransactionOption option)
		{
			Transaction caller = Transaction.Current;
			if (option == TransactionOption.RequiresNew || (option == TransactionOption.Required && caller == null))
			{
				transaction = new CommittableTransaction();
				root = true;
			}
			else if (option == TransactionOption.Required || option == TransactionOption.Supported)
				transaction = caller;
		}

		internal static ObjectContext Get()
		{
			if (current == null)
				throw new COMException("There is no MTS object context", unchecked((int)0x8004E004));
			return current;
		}

		/// <summary>
		/// A call begins in this context: it becomes the thread's context and its transaction the ambient one.
		/// </summary>
		internal void Enter()
		{
			outer = current;
			outerTransaction = Transaction.Current;
			current = this;
			Transaction.Current = transaction;
			Done = false;
		}

		internal void Leave()
		{
			current = outer;
			Transaction.Current = outerTransaction;
			outer = null;
			outerTransaction = null;
		}

		/// <summary>
		/// The activation ends: a transaction voted inconsistent is rolled back (the caller's too, which dooms it);
		/// one this context began is committed otherwise. When the connection enlisted in it was closed before, Mono's
		/// SqlClient sends the commit or rollback and then throws ObjectDisposedException (SqlDelegatedTransaction) while
		/// it lets the connection go; the work has ended as voted, so that exception is passed over.
		/// </summary>
		internal void End()
		{
			if (transaction == null)
				return;
			try
			{
				if (!Consistent)
					transaction.Rollback();
				else if (root)
					((CommittableTransaction)transaction).Commit();
			}
			catch (Exception e)
			{
				if (!(e is ObjectDisposedException || e.InnerException is ObjectDisposedException))
					throw;
			}
			finally
			{
				transaction = null;
			}
		}
	}
}
