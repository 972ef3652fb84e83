/*
 * Exposes only a read-only handler identifier string; this contract declares no setter.
 */
namespace Eltelix.NetCommunity.WebService.Interfaces
{
    public interface ICustomServiceHandlerAttribute
    {
        string HandlerGuid {get;}
    }
}
