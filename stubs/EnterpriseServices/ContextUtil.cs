// Stands in for System.EnterpriseServices.ContextUtil (the COM+ object context), which throws NotImplementedException
// under Mono. The context of the running call holds the done and consistent bits that SetComplete, SetAbort and
// DeactivateOnReturn set, and the call's transaction as System.Transactions' ambient transaction, so that a SqlClient
// connection opened in the call enlists in it. Built into the stand-in assembly and, with the framework's
// TransactionOption, into 052_WebServices.
using System;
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
			set { ObjectContext.Get().Done = value; }
		}
	}

	/// <summary>
	/// The context of one activation: its transaction (COM+ starts one for Required) and the bits its calls set.
	/// </summary>
	internal sealed class ObjectContext
	{
		[ThreadStatic]
		private static ObjectContext current;

		internal bool Done;
		internal bool Consistent = true;
		private CommittableTransaction transaction;

		internal ObjectContext(TransactionOption option)
		{
			if (option == TransactionOption.Required)
				transaction = new CommittableTransaction();
		}

		internal static ObjectContext Get()
		{
			return current;
		}

		/// <summary>
		/// A call begins in this context: it becomes the thread's context and its transaction the ambient one.
		/// </summary>
		internal void Enter()
		{
			current = this;
			Transaction.Current = transaction;
			Done = false;
		}

		internal void Leave()
		{
			current = null;
			Transaction.Current = null;
		}

		/// <summary>
		/// The activation ends: its transaction is rolled back when voted inconsistent, else committed. When the
		/// connection enlisted in it was closed before, Mono's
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
				else
					transaction.Commit();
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
