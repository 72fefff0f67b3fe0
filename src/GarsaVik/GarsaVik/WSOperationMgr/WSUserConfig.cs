using System;
using TalveRa.Interface;
using TalveRa.DataStructures;
using TalveRa.Define;
using System.Collections.Specialized;
using GarsaVik.WebserviceWrappers;
using GarsaVik.Helper;
using GarsaVik.Webservices;

namespace GarsaVik.WSOperationMgr
{
    /// <summary>
    /// This class provides wrapper functions for the user configuration web services
    /// </summary> 
    public sealed class WSUserConfig : MarshalByRefObject,IWSUserConfig
    {
       public WSUserConfig()
        {		
	}
        /// <summary>
        /// Copies the PATH attribute of the personal workspace preference into path. Returns
        /// E_SUCCESSFULL only when the preference exists and PATH is non-null. Otherwise path keeps
        /// its incoming value.
        /// </summary>
        public int GetUserHomeFolder(ref CContext cContext, ref string path)
        {
            int iResult = (int)WSUserConfigOpResult.E_GET_USER_HOME_FOLDER_FAILED;

            try
            {
                UserManagerServiceWrapper cobjUserManagerserviceWrapper = GarsaVik.Helper.WSManager.GetUserManager(ref cContext);
                //Preparing the request attributes to get the user preferences
                AttributeRequest[] Req_attrs = new AttributeRequest[1];
                Req_attrs[0] = new AttributeRequest(Attributes.PATH);
                //Calling method to get user preferences
                Preference preference = cobjUserManagerserviceWrapper.getUserPreference(FdkConstants.USERPREFERENCE_USERPROPERTIES_PERSONALWORKSPACE, Req_attrs);
                //Checking if the userpreference object has any value
                if (preference != null)
                {
                    // preference.value must be an Item. Any other type throws
                    // InvalidCastException, handled below as a failure.
                    HybridDictionary attrmap = ((Item)preference.value).attributesMap();
                    if (attrmap[Attributes.PATH] != null)
                    {
                        path = attrmap[Attributes.PATH].ToString();
                        iResult = (int)WSUserConfigOpResult.E_SUCCESSFULL;
                    }
                }
            }
            catch (Exception)
            {
                // Any exception from the service call or the casts gives the same failure code as
                // a missing preference.
                iResult = (int)WSUserConfigOpResult.E_GET_USER_HOME_FOLDER_FAILED;
            }

            return iResult;
        }
    }

    /// <summary>
    /// Results of GetUserHomeFolder, in the framework's codes.
    /// </summary>
    public enum WSUserConfigOpResult
    {
        E_SUCCESSFULL = TalveRa.Define.ErrorCode.WSF_SUCCESS,
        E_GET_USER_HOME_FOLDER_FAILED = TalveRa.Define.ErrorCode.WSF_FAILURE
    }
}
