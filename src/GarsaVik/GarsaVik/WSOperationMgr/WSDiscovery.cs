/*
 * Checks whether the web service answers by making one item request through the common manager. A
 * not-found failure or a closed-connection failure becomes a no-service code.
 */
using System;
using System.Windows.Forms;
using TalveRa.DataStructures;
using TalveRa.Interface;


using GarsaVik.Helper;

namespace GarsaVik.WSOperationMgr
{
    [Serializable()]
    public class WSDiscovery : MarshalByRefObject, IWSDiscovery
    {
        public int DiscoverWebService(ref CContext ctx)
        {
            int nRet = TalveRa.Define.ErrorCode.NOERROR;

            try
            {
                WSManager.GetCommonManager(ref ctx).getItem(-1, null);
            }
            catch (Exception oEx)
            {
                // Only these two message texts count as no service. Any other exception, and
                // success, both return NOERROR.
                if (oEx.Message.IndexOf("404", 0, oEx.Message.Length) != -1 || oEx.Message.IndexOf("The underlying connection was closed", 0, oEx.Message.Length) != -1)
                {
                    nRet = TalveRa.Define.ErrorCode.WSF_NOSERVICEAVAILBLE;
                }
            }

            return nRet;
        }
    }
}
