/*
 * Carries a method identifier string, untyped arguments, and separate assembly-name and type-name
 * strings.
 */
namespace Eltelix.NetCommunity.WebService.Interfaces
{
    public interface ICustomMethodArgs
    {
        string MethodGuid { get; set; }
        
		object MethodArgs { get; set; }
        string MethodArgsAssemblyName { get; set; }
        string MethodArgsTypeName { get; set; }
    }
}
