// Stands in for the COM+ catalog settings of System.EnterpriseServices that the components of 021, 045 and 051 set
// with attributes: TransactionOption and the attributes Transaction, AutoComplete, ConstructionEnabled,
// JustInTimeActivation and ObjectPooling. ServicedComponent.cs reads them where COM+ would read the catalog.
using System;

namespace System.EnterpriseServices
{
	public enum TransactionOption
	{
		Disabled = 0,
		NotSupported = 1,
		Required = 3
	}

	[AttributeUsage(AttributeTargets.Class)]
	public sealed class TransactionAttribute : Attribute
	{
		private TransactionOption val;

		public TransactionAttribute(TransactionOption val)
		{
			this.val = val;
		}

		public TransactionOption Value
		{
			get { return val; }
		}
	}

	/// <summary>
	/// A method marked so sets the done bit when it returns, and votes abort when it throws.
	/// </summary>
	[AttributeUsage(AttributeTargets.Method)]
	public sealed class AutoCompleteAttribute : Attribute
	{
	}

	[AttributeUsage(AttributeTargets.Class)]
	public sealed class ConstructionEnabledAttribute : Attribute
	{
		private bool enabled = true;
		private string def = "";

		public bool Enabled
		{
			get { return enabled; }
			set { enabled = value; }
		}

		public string Default
		{
			get { return def; }
			set { def = value; }
		}
	}

	[AttributeUsage(AttributeTargets.Class)]
	public sealed class JustInTimeActivationAttribute : Attribute
	{
		private bool enabled;

		public JustInTimeActivationAttribute(bool val)
		{
			enabled = val;
		}

		public bool Value
		{
			get { return enabled; }
		}
	}

	[AttributeUsage(AttributeTargets.Class)]
	public sealed class ObjectPoolingAttribute : Attribute
	{
		private int minPoolSize = 0;
		private int maxPoolSize = 1048576;
		private int creationTimeout = 60000;

		public int MinPoolSize
		{
			get { return minPoolSize; }
			set { minPoolSize = value; }
		}

		public int MaxPoolSize
		{
			get { return maxPoolSize; }
			set { maxPoolSize = value; }
		}

		/// <summary>
		/// Milliseconds a creation waits for a free object when MaxPoolSize objects exist.
		/// </summary>
		public int CreationTimeout
		{
			get { return creationTimeout; }
			set { creationTimeout = value; }
		}
	}
}
