using System.Linq;

namespace TalveRa.Interface
{
    /// <summary>
    /// An <see cref="TalveRa.Interface.ISSOCookie"/> interface to retrieve  ODBSAMLToken1 cookie and redirect url from SSO service.
    /// </summary>
    public interface ISSOCookie
    {
        /// <summary>
        /// Pure SSO realm ODBSAMLToken1 cookie: Returns ODBSAMLToken1 cookie using configured SSO URL.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        ///<param name="sCookie">
        /// Returns the SSO service's ODBSAMLToken1 Cookie
        /// </param>
        ///<param name="bShowSSOWindow">
        /// Whether the SSO window may be shown
        /// </param>
        /// </summary>
        int GetSSOCookie(ref TalveRa.DataStructures.CContext cContext, ref string sCookie, bool bShowSSOWindow);
        /// <summary>
        /// Returns the ODBSAMLToken1 cookie using the given url.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        ///<param name="strUrlPath">
        /// given url string
        ///</param>
        /// <param name="sCookie">
        /// Returns the SSO service's ODBSAMLToken1 Cookie
        /// </param>
        ///<param name="bShowSSOWindow">
        /// Whether the SSO window may be shown
        /// </param>
        ///</summary>
        int GetSSOCookieWithUrl(ref TalveRa.DataStructures.CContext cContext, string strUrlPath, ref string sCookie, bool bShowSSOWindow);
    }//class ends
}
