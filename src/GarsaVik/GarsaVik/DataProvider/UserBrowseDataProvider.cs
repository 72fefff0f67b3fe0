/*
 * Searches domain users using the UserSearchParam held in the session context and stores the
 * matches as UserDataObject entries under USERS. initialize builds the search options with
 * getSearchOptions, calls findDomainUsers and maps each returned Item to a UserDataObject. A null
 * reply from the service is reported as PS_NO_HITS. Two SOAP fault codes become status results: a
 * too-large result gives PS_INPUT_INVALID and an invalid option gives PS_NOT_AUTHORIZED, while any
 * other fault is rethrown. getUsers reads the stored array back after initialize.
 */
using System;
using System.Collections;

using System.Text;
using TalveRa.DataStructures;

using CUsrDefs = TalveRa.Define.Attributes;
using CFdkDefs = TalveRa.Define.FdkConstants;

using GarsaVik.Helper;
using GarsaVik.WebserviceWrappers;
using GarsaVik.WSException;
using GarsaVik.DataProvider.Data;

using GarsaVik.Webservices;

namespace GarsaVik.DataProvider
{
   internal class UserBrowseDataProvider : EcmDataProvider
    {
      private static string USERS = "USERS";
      
      private static string OPTIONS_STARTS_WITH = "startsWith";

      /// <summary>
      /// Only first name, last name and e-mail address are requested for each user; the id and name
      /// are read from the Item itself.
      /// </summary>
      private static AttributeRequest[] USER_REQUEST = { new AttributeRequest(CUsrDefs.FIRST_NAME),
                                                           new AttributeRequest(CUsrDefs.LAST_NAME),
                                                           new AttributeRequest(CUsrDefs.EMAIL_ADDRESS)  
                                                       };

      public override int initialize(ref CContext cContext, FdkExceptionEntry conflict, SessionCtx ctx)
        {
            int op = (int)DataProvider.Define.CDataProvider.PS_OK;
            Init();
            // Starts as an empty array, so USERS holds an empty array when no search parameter is
            // given or the service returns null.
            UserDataObject[] usr = new UserDataObject[0];
            // INPUTPARAM must be a UserSearchParam or null; a null parameter skips the search and
            // the status stays PS_OK.
            NamedValue[] searchOptions = getSearchOptions((UserSearchParam)ctx.INPUTPARAM);
            
            if (searchOptions != null)
            {
                UserManagerServiceWrapper userManagerSvcWrapper = WSManager.GetUserManager(ref cContext);
                Item[] searchUsers = null;
                try
                {
                    searchUsers = userManagerSvcWrapper.findDomainUsers(searchOptions, USER_REQUEST);
                }
                catch (System.Web.Services.Protocols.SoapException se)
                {
                    // Looks up the fault's detailed error code in FdkErrorCodes; when the lookup
                    // gives null, the fault is rethrown.
                    object info = TalveRa.Define.FdkErrorCodes.GetValue(WSFdkExceptionMgr.GetFdkException(se).detailedErrorCode);

                    if (info != null)
                    {
                        // Both early returns happen before USERS is added, so getUsers then
                        // returns null rather than an empty array.
                        if ((int)info == TalveRa.Define.FdkErrorCodes.ORACLE_FDK_SEARCH_RESULT_TOO_LARGE)
                            return (int)DataProvider.Define.CDataProvider.PS_INPUT_INVALID;
                        if ((int)info == TalveRa.Define.FdkErrorCodes.ORACLE_FDK_INVALID_OPTION)
                            return (int)Define.CDataProvider.PS_NOT_AUTHORIZED;
                    }
                    throw se;  
                }
                   
                if (searchUsers != null)
                {
                        usr = new UserDataObject[searchUsers.Length];
                        for (int i = 0; i < searchUsers.Length; i++)
                        {
                            usr[i] = new UserDataObject(searchUsers[i].attributesMap(), searchUsers[i].id, searchUsers[i].name);
                        }                    
                    
                }
                else
                {
                    // Only a null reply counts as no hits; an empty array keeps PS_OK with zero
                    // users.
                    op = (int)DataProvider.Define.CDataProvider.PS_NO_HITS;
                }
            }
           
            Add(USERS, usr);

            return op;
        }

        public UserDataObject[] getUsers()
        {
            return (UserDataObject[])this[USERS];
        }

        private NamedValue[] getSearchOptions(UserSearchParam usrParam)
        {
            if (usrParam == null)
                return null;
            
            // Only non-null fields become filters, and each value is passed as given, without
            // wildcards. For example, with only FIRST_NAME set, the result has three entries: the
            // first-name filter plus the two sort options.
            ArrayList nameValues = new ArrayList();
            if (usrParam.FIRST_NAME != null)
            {
                nameValues.Add(new NamedValue(CUsrDefs.FIRST_NAME, usrParam.FIRST_NAME));
            }
            if (usrParam.LAST_NAME != null)
            {
                nameValues.Add(new NamedValue(CUsrDefs.LAST_NAME, usrParam.LAST_NAME));
            }

            if (usrParam.USER_NAME != null)
            {
                nameValues.Add(new NamedValue(CUsrDefs.NAME, usrParam.USER_NAME));
            }

            // Sort by FirstName Always
            nameValues.Add(new NamedValue(TalveRa.Define.Options.PRIMARY_SORT_ATTRIBUTE, CUsrDefs.FIRST_NAME));
            // The two sort entries are always appended, so a parameter with every field null still
            // yields a non-null array and a search runs with no filter.
            nameValues.Add(new NamedValue(TalveRa.Define.Options.PRIMARY_SORT_DIRECTION, true));

            return (NamedValue[])nameValues.ToArray(typeof(NamedValue));
        }

        private NamedValue getSearchBasedNamedValue(String searchOption, String key, String value)
        {
            StringBuilder sb = new StringBuilder();
            
            if (value.Trim().Equals("*"))
            {
                value = "";
            }

            if (searchOption != null && searchOption.Equals(OPTIONS_STARTS_WITH))
            {
                sb.Append(value).Append("*");
            }
            else
            {
                sb.Append("*").Append(value).Append("*");
            }

            return (new NamedValue(key, sb.ToString()));
        }

        public static long getUserIdFromName(ref CContext cContext, String userName)
        {
            // Returns WSF_DONOTEXIST whenever the lookup throws, whether the user is missing or
            // the call fails; the exception is discarded.
            long userId = TalveRa.Define.ErrorCode.WSF_DONOTEXIST;
            try
            {
                userId = WSManager.GetUserManager(ref cContext).getUser(userName, null).id;
            }
            catch (System.Exception)
            {
                
            }

            return userId;
        }
    }
}
