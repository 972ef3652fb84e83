/*
 * Same member signature as ICustomMethod, but a separate interface with no inheritance between
 * them.
 */
namespace Eltelix.NetCommunity.WebService.Interfaces
{
    public interface IRequestHandler
    {
        object GetResponse(IRequestSender sender, object args);
    }

}
