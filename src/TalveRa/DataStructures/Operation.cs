using System;

namespace TalveRa.DataStructures
{
    /// <summary>
    /// The Operations supported by the Application.These are sent as messages from the User Interface
    /// </summary>
    public class OPERATIONS
    {
        /// <summary>
        /// Each value is a string typed as object, so == against another object compares
        /// references; use Equals to compare the text.
        /// </summary>
        public static object COPY { get { return "copy"; } }
        public static object CUT { get { return "cut"; } }
        public static object UPLOAD { get { return "upload"; } }
        public static object MOVE { get { return "move"; } }
        public static object DELETE { get { return "delete"; } }
        public static object PASTELINK { get { return "pasteLink"; } }
        public static object COPYVERSION { get { return "copyVersion"; } }
        public static object PASTERVERSIONLINK { get { return "pasteVersionLink"; } }
    }

    [Serializable()]
    public class SERVERCONFIG
    {
        /// <summary>
        /// A public field, not a property; 1024 is the default for both the listening server and
        /// the client.
        /// </summary>
        public int Port = 1024; // server (listenning) and client default port number
    }
}
