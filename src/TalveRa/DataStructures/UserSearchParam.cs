/*
 * Holds the first name, last name and user name for a user search; each starts as null and is set
 * by callers through its property.
 */
namespace TalveRa.DataStructures
{
    public class UserSearchParam
    {
        private string m_sFirstName;
        public string FIRST_NAME  { get { return m_sFirstName; } set { m_sFirstName = value; } }

        private string m_sLastName;
        public string LAST_NAME { get { return m_sLastName; } set { m_sLastName = value; } }

        private string m_sUserName;
        public string USER_NAME { get { return m_sUserName; } set { m_sUserName = value; } }

        public UserSearchParam()
        {
            m_sFirstName = null;
            m_sLastName = null;
            m_sUserName = null;
        }
    }
}
