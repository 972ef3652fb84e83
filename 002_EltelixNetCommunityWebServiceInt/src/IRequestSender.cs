/*
 * A sender exposes three untyped session contexts, a session cache and a one-string trace method;
 * IRequestService separately exposes a read-only database number.
 */
namespace Eltelix.NetCommunity.WebService.Interfaces
{
    public interface IRequestSender
    {
		object SessionContext
        {
            get;
        }

		object SessionContextEE
		{
			get;
		}

		object SessionContextFE
		{
			get;
		}
		
		ISessionCache Cache
		{
			get;
		}

		void WriteMsgTrace(string sTraceMsg);
    }

    public interface IRequestService
    {
        int DatabaseNumber { get;}
    }

}
