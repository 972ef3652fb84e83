/*
 * Result counterpart of the arguments contract: the identifier, an untyped response with assembly
 * and type name strings, and an untyped error slot.
 */
namespace Eltelix.NetCommunity.WebService.Interfaces
{
    public interface ICustomMethodResponse
    {
        string MethodGuid { get; set; }

        object Response { get; set; }

        string ResponseAssemblyName { get; set; }

        string ResponseTypeName { get; set; }
		
		object ErrorInfo { get; set; }
    }
}
