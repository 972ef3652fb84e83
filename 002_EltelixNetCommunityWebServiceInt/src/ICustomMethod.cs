/*
 * Contract for a custom operation turning a sender and untyped arguments into an untyped response.
 */
namespace Eltelix.NetCommunity.WebService.Interfaces
{
    public interface ICustomMethod
    {
        object GetResponse(IRequestSender sender, object args);
    }
}
