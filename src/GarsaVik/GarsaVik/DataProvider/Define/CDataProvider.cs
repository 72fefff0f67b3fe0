using TalveRa.Define;

namespace GarsaVik.DataProvider.Define
{
    /// <summary>
    /// Status codes of the data providers, shared with the dialogs (25000 done, 25002 cancelled).
    /// </summary>
    public enum CDataProvider
    {
        PS_OK = ErrorCode.WSF_SUCCESS,
        PS_CANCEL = ErrorCode.WSF_CANCELLED,
        PS_INPUT_INVALID = ErrorCode.WSF_SEARCHTOOLARGE,
        PS_NOT_AUTHORIZED = ErrorCode.WSF_INVALIDSEARCHOPTION,
        PS_NO_HITS = ErrorCode.WSF_NOSEARCHRESULT
    }
}
