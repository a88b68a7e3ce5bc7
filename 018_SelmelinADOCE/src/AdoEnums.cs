/*
 * Declares the numeric codes that the wrappers box into Invoke arguments and unbox from Invoke
 * results, so each value crosses to the ADOCE component exactly as written here.
 */
namespace Selmelin.ADOCE
{
	public enum AdoBookmarkEnum
	{
		adBookmarkCurrent	= 0,
		adBookmarkFirst		= 1,
		adBookmarkLast		= 2
	};

	public enum AdoCommandEnum
	{
		adCmdUnspecified	= -1,
		adCmdText			= 1,
		adCmdTable			= 2,
		adCmdStoredProc		= 4,
		adCmdUnknown		= 8,
		adCmdTableDirect	= 512
	};

	/// <summary>
	/// Mode values combine as bits: adModeReadWrite 3 is Read 1 | Write 2, and adModeShareExclusive
	/// 12 is ShareDenyRead 4 | ShareDenyWrite 8.
	/// </summary>
	public enum AdoConnectModeEnum
	{
		adModeUnknown			= 0,
		adModeRead				= 1,
		adModeWrite				= 2,
		adModeReadWrite			= 3,
		adModeShareDenyRead		= 4,
		adModeShareDenyWrite	= 8,
		adModeShareExclusive	= 12,
		adModeShareDenyNone		= 16
	};

	public enum AdoCursorLocationEnum
	{
		adUseNone							= 1,
		adUseServer							= 2
	};

	/// <summary>
	/// Most options are single bits, but the last three are not; for example, adAddNew 16778240 is
	/// 16777216 + 1024.
	/// </summary>
	public enum AdoCursorOptionEnum
	{
		adHoldRecords		= 256,
		adMovePrevious		= 512,
		adBookmark			= 8192,
		adApproxPosition	= 16384,
		adUpdateBatch		= 65536,
		adResync			= 131072,
		adFind				= 524288,
		adSeek				= 4194304,
		adIndex				= 8388608,
		adAddNew			= 16778240,
		adDelete			= 16779264,
		adUpdate			= 16809984
	};

	public enum AdoCursorTypeEnum
	{
		adOpenUnspecified	= -1,
		adOpenForwardOnly	= 0,
		adOpenKeyset		= 1,
		adOpenDynamic		= 2,
		adOpenStatic		= 3
	};

}
