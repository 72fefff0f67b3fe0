/*
 * Holds a user's profile values in the base dictionary, read by attribute key for first name, last
 * name and email. The user id and user name are kept in fields set by the constructor.
 */
using System;
using System.Collections.Specialized;


namespace GarsaVik.DataProvider.Data
{
    using Define = TalveRa.Define.Attributes;
    public class UserDataObject : DataObject 
    {
        private long m_UsrId;
        private string m_strUsrName;

        public UserDataObject(HybridDictionary data, long id, string strUsrName) : base(data, null, null) 
        {
            m_UsrId = id;
            m_strUsrName = strUsrName;
        }

        public Object getFirstName() { return get(Define.FIRST_NAME); }
        public Object getLastName() { return get(Define.LAST_NAME); }
        public Object getUsrName() { return m_strUsrName; }
        public Object getEmail() { return get(Define.EMAIL_ADDRESS); }
        public long getUsrID() { return m_UsrId; }
    }
}
