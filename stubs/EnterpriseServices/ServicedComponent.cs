// Stands in for System.EnterpriseServices.ServicedComponent and for COM+, the host that runs it (under Mono the
// framework's class is a plain base class and nothing hosts it). A ServicedComponent is a ContextBoundObject, so `new`
// on a component class gives the client a proxy (ComponentHost) through which COM+'s part is done: construction with
// the ConstructionEnabled string, object pooling (MinPoolSize, MaxPoolSize, CreationTimeout, CanBePooled),
// just-in-time activation (Activate on activation, Deactivate when a call leaves the done bit set) and the
// transaction of each activation (ContextUtil.cs). Under Mono a call compiled as IL `call` (C# `new X().M()`) goes
// past the proxy to the object itself; a client that keeps the reference in a variable calls through the proxy.
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Activation;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Runtime.Serialization;
using System.Threading;

namespace System.EnterpriseServices
{
	[ComponentHost]
	public abstract class ServicedComponent : ContextBoundObject
	{
		protected internal virtual void Activate()
		{
		}

		protected internal virtual void Deactivate()
		{
		}

		protected internal virtual bool CanBePooled()
		{
			return false;
		}

		protected internal virtual void Construct(string s)
		{
		}
	}

	internal sealed class ComponentHostAttribute : ProxyAttribute
	{
		public override MarshalByRefObject CreateInstance(Type serverType)
		{
			return (MarshalByRefObject)new ComponentHost(serverType).GetTransparentProxy();
		}
	}

	/// <summary>
	/// The client's reference to a component. An activation takes an object of the class and calls Activate; each call
	/// runs in the activation's context; a call that leaves the done bit set (AutoComplete, SetComplete, SetAbort,
	/// DeactivateOnReturn) on a just-in-time activated object deactivates it: Deactivate, the end of its transaction,
	/// and its release to the pool. The next call activates an object again.
	/// </summary>
	internal sealed class ComponentHost : RealProxy
	{
		private ComponentClass cls;
		private ServicedComponent server;
		private ObjectContext context;

		internal ComponentHost(Type type) : base(type)
		{
			cls = ComponentClass.Of(type);
		}

		public override IMessage Invoke(IMessage msg)
		{
			if (msg is IConstructionCallMessage)
			{
				Activate();
				return new ConstructionResponse(null, null);
			}
			IMethodCallMessage call = (IMethodCallMessage)msg;
			if (server == null)
				Activate();
			IMethodReturnMessage ret;
			context.Enter();
			try
			{
				ret = RemotingServices.ExecuteMessage(server, call);
			}
			finally
			{
				context.Leave();
			}
			if (call.MethodBase.IsDefined(typeof(AutoCompleteAttribute), true))
			{
				context.Done = true;
				if (ret.Exception != null)
					context.Consistent = false;
			}
			if (context.Done && cls.Jit)
				Deactivate();
			return ret;
		}

		private void Activate()
		{
			server = cls.Take();
			context = new ObjectContext(cls.Transaction);
			server.Activate();
		}

		private void Deactivate()
		{
			try
			{
				server.Deactivate();
				context.End();
			}
			finally
			{
				cls.Release(server);
				server = null;
				context = null;
			}
		}
	}

	/// <summary>
	/// The catalog entry of a component class, read from its attributes, and its objects: those in the pool and the
	/// count of all that exist.
	/// </summary>
	internal sealed class ComponentClass
	{
		private static Hashtable classes = new Hashtable();

		internal TransactionOption Transaction = TransactionOption.Disabled;
		internal bool Jit;
		private Type type;
		private string constructString;
		private bool pooled;
		private int minPoolSize = 0;
		private int maxPoolSize = int.MaxValue;
		private int creationTimeout = Timeout.Infinite;
		private Stack pool = new Stack();
		private int count;

		internal static ComponentClass Of(Type type)
		{
			lock (classes)
			{
				if (classes[type] == null)
					classes[type] = new ComponentClass(type);
				return (ComponentClass)classes[type];
			}
		}

		private ComponentClass(Type type)
		{
			this.type = type;
			TransactionAttribute transaction = (TransactionAttribute)Attribute.GetCustomAttribute(type, typeof(TransactionAttribute));
			JustInTimeActivationAttribute jit = (JustInTimeActivationAttribute)Attribute.GetCustomAttribute(type, typeof(JustInTimeActivationAttribute));
			ConstructionEnabledAttribute construction = (ConstructionEnabledAttribute)Attribute.GetCustomAttribute(type, typeof(ConstructionEnabledAttribute));
			ObjectPoolingAttribute pooling = (ObjectPoolingAttribute)Attribute.GetCustomAttribute(type, typeof(ObjectPoolingAttribute));
			if (transaction != null)
				Transaction = transaction.Value;
			// COM+ turns just-in-time activation on for every class that takes part in transactions.
			Jit = (jit != null && jit.Value) || Transaction == TransactionOption.Required;
			if (construction != null && construction.Enabled)
				constructString = construction.Default;
			pooled = pooling != null;
			if (pooled)
			{
				minPoolSize = pooling.MinPoolSize;
				maxPoolSize = pooling.MaxPoolSize;
				creationTimeout = pooling.CreationTimeout;
			}
		}

		/// <summary>
		/// An object for an activation: the pool is first filled up to MinPoolSize; a pooled object is taken, or a new
		/// one made while fewer than MaxPoolSize exist, else the caller waits CreationTimeout for one to come back.
		/// </summary>
		internal ServicedComponent Take()
		{
			lock (this)
			{
				while (count < minPoolSize)
					pool.Push(Create());
				while (pool.Count == 0 && count >= maxPoolSize)
					if (!Monitor.Wait(this, creationTimeout))
						throw new COMException("COM+ activation failed because the activation could not be completed in the specified amount of time.", unchecked((int)0x8004E024));
				return pool.Count > 0 ? (ServicedComponent)pool.Pop() : Create();
			}
		}

		/// <summary>
		/// A deactivated object goes back to the pool if its class is pooled and it says it can be; else it is dropped.
		/// </summary>
		internal void Release(ServicedComponent sc)
		{
			lock (this)
			{
				if (pooled && sc.CanBePooled())
					pool.Push(sc);
				else
					count--;
				Monitor.Pulse(this);
			}
		}

		private ServicedComponent Create()
		{
			ServicedComponent sc = (ServicedComponent)FormatterServices.GetUninitializedObject(type);
			type.GetConstructor(Type.EmptyTypes).Invoke(sc, null);
			if (constructString != null)
				sc.Construct(constructString);
			count++;
			return sc;
		}
	}
}
