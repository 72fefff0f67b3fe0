namespace TalveRa.Interface
{
    /// <summary>
    /// An <see cref="TalveRa.Interface.IWSUserConfig"/> interface provides access to ODWS user configuration.
    /// </summary>
    public interface IWSUserConfig
    {
        /// <summary>
        /// Returns the user's home folder
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        /// <param name="path">
        /// The returned user home path
        /// </param>
        ///</summary>
        int GetUserHomeFolder(ref TalveRa.DataStructures.CContext cContext, ref string path);
    }//class ends
}
