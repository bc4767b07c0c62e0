/*
 * Exposes one remotable object: remote clients call Request, which raises OnRequest with the id
 * for server-side subscribers, who must attach first.
 */
using System;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;


namespace ECRIS.Comm.Remoting
{
	public sealed class Remoter:MarshalByRefObject,IClientObject,IServerObject
	{
		public delegate void RequestEventHandler(object sender,RemoterEventArgs e);

		private       RequestEventHandler  mRequestHandler;
		private static Remoter             mInstance = null;

		#region   IServerObject 成员

		


		/// <summary>
		/// Synchronized accessors keep concurrent subscribe and unsubscribe calls from losing
		/// delegates.
		/// </summary>
		public event RequestEventHandler OnRequest
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				mRequestHandler += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				mRequestHandler -= value;
			}
		}

		#endregion

		/// <summary>
		/// Built lazily; after DistroyInstance, the next access creates a fresh object.
		/// </summary>
		public static Remoter Instance
		{
			get
			{
				if(mInstance == null)
				{
					mInstance = new Remoter();
				}
				return mInstance;
			}
		}

		#region 构造函数

		private Remoter()
		{
		}

		public void DistroyInstance()
		{
			if(mInstance != null)
			{
				mInstance = null;
			}
		}

		#endregion

		#region  重载方法 InitializeLifetimeService（）此方法的目的为该类禁用生存期

		/// <summary>
		/// A null lease never expires, so remoting keeps this object alive.
		/// </summary>
		public override object InitializeLifetimeService( ) 
		{ 
			return null; 
		}

		#endregion

		#region 主事件激活方法 Request（）

		/// <summary>
		/// Callers don't wait, and handler exceptions don't return to them.
		/// </summary>
		[OneWay] 
		public void Request(long id)
		{		
			mRequestHandler(this,new RemoterEventArgs(id));
		}

		#endregion


	}
}
