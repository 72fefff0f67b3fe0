namespace TalveRa.DataStructures
{
    /// <summary>
    /// This is a generic structure which governs a message for the OPERATIONS mechanism
    /// 
    /// It has two members WPARAM and  LPARAM
    /// </summary>
    public class Param
    {
        private object wParam = null;
        private object lParam = null;

        /// <summary>
        /// Either part may be null; both references are stored as given and can be replaced later
        /// through the properties.
        /// </summary>
        public Param(object WPARAM,
                        object LPARAM)
        {
            wParam = WPARAM;
            lParam = LPARAM;
        }

        public object WPARAM { get { return wParam; } set { wParam = value; } }
        public object LPARAM { get { return lParam; } set { lParam = value; } }
    }
}
