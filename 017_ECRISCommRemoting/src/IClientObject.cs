using System.Runtime.Remoting.Messaging;

namespace ECRIS.Comm.Remoting
{
	#region IClientObjet 摘要说明。

	/// <summary>
	/// 描述剧场信息系统客户端的接口
	/// </summary>
	public interface IClientObject
	{
		/// <summary>
		/// Clients call this; the server sees the id through OnRequest. One-way, as Remoter's, so the
		/// client returns at once and the server sends no reply.
		/// </summary>
		[OneWay]
		void Request(long id);
	}

	#endregion
}
