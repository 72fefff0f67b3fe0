namespace TalveRa.Interface
{
    /// <summary>
    /// An <see cref="TalveRa.Interface.IWSDiscovery"/> interface for ODWSFramework to discover a valid webservices installation.
    /// </summary>
    public interface IWSDiscovery
    {
        /// <summary>
        ///  Discovers a valid webservice installation and returns zero to indicate success.
        /// <param name="ctx">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        /// </summary>
        int DiscoverWebService(ref TalveRa.DataStructures.CContext ctx);
    }//class ends
}
