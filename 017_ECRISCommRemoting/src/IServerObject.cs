/*
 * Lets the server subscribe to ids arriving through Remoter's Request calls.
 */
namespace  ECRIS.Comm.Remoting
{
	public interface  IServerObject
	{
		event ECRIS.Comm.Remoting.Remoter.RequestEventHandler OnRequest;		
	}
}
