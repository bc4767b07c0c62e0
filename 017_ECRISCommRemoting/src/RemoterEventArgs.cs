/*
 * Carries the long id from Request to OnRequest subscribers; the constructor sets it and ID can
 * overwrite it.
 */
using System;

namespace ECRIS.Comm.Remoting
{
	public class RemoterEventArgs:EventArgs
	{
		//注册用户ID
		private       long                mRegisterUserID;      
	
		public long ID
		{
			get
			{
				return this.mRegisterUserID;
			}
			set
			{
				this.mRegisterUserID = value;
			}
		}
		public RemoterEventArgs(long id)
		{
			this.mRegisterUserID = id;      
		}
	}
}
