/*
 * Carries an integer error code and a detail message in an ApplicationException, and writes both
 * into serialization data and reads them back, so they survive serialization.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace TalveRa.WSException
{
    [Serializable()]
    public class WSFrameworkException: System.ApplicationException
    {
        private int iErrorCode;
        private string strExpMsg;

        /// <summary>
        /// The message is kept only in strExpMsg and is not passed to the base constructor, so read
        /// it through GetExceptionDetail rather than Message.
        /// </summary>
        public WSFrameworkException(int errorCode, string strMessage)
        {
            iErrorCode = errorCode;
            strExpMsg = strMessage;
        }

        /// <summary>
        /// The keys read here must match those written in GetObjectData.
        /// </summary>
        protected WSFrameworkException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            iErrorCode = info.GetInt32("iErrorCode");
            strExpMsg = info.GetString("strExpMsg");
        }

        [SecurityPermission(SecurityAction.Demand, SerializationFormatter=true)]
        public override void  GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("iErrorCode", iErrorCode);
            info.AddValue("strExpMsg", strExpMsg);
        }

        public int GetErrorCode()
        {
            return iErrorCode;
        }

        public string GetExceptionDetail()
        {
            return strExpMsg;
        }
    }
}
