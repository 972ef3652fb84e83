/*
 * Defines two Guid-tagged int enums: one picks a sort kind, the other an alignment.
 */
namespace Eltelix.PIA.RE7.LO_SCWrap
{
	using System;
	using System.Runtime.InteropServices;

	[Guid("00FE42BC-A01B-468C-BD78-7716E4008B27")]
	public enum sgSortTypes : int
	{
		/// <summary>
		/// Values are implicit from 0, so reordering or inserting members changes them.
		/// </summary>
		sgSortNumber,
		sgSortDate,
		sgSortCurrency,
		sgSortString,
		sgCustomType
	}

	[Guid("570649E3-1735-441B-9CF9-BFA0189FCD77")]
	public enum supAlignments : int
	{
		supAlignLeft,
		supAlignRight,
		supAlignCenter
	}
}
