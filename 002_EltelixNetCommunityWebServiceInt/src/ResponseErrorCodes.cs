/*
 * Members have no explicit values, so they number from 0 upward, and reordering them changes each
 * code's value.
 */
namespace Eltelix.NetCommunity.WebService.Interfaces
{
	public enum ResponseErrorCodes
	{
		err_ServiceAuthorationDenied,
		err_InvalidConnectionDBNumber,
		err_RequestProcessingError,
		err_RE7_DataObject_Error,
		err_COM_Exception,
		err_MessageExceptionCode,
		err_EE7_DataObject_Error
	}
}
