using System;

namespace TalveRa.DataStructures
{
	/// <summary>
	/// CProxy Describes a proxy to the Web Service
	/// </summary>
	[Serializable()]
	public class CProxy
	{
		private string strURL = null;
		/// <summary>
		/// The port is kept as text and defaults to "80"; the URL, user and password stay null
		/// until set.
		/// </summary>
		private string strPort = "80";
		private string strUSr = null;
		private string strPwd = null;

		/// <summary>
		/// getter and setter for the proxy URL
		/// </summary>
		public string URL { get { return strURL; } set { strURL = value; } }
		/// <summary>
		/// getter and setter for the proxy PORT
		/// </summary>
		public string PORT { get { return strPort; } set { strPort = value; } }
		/// <summary>
		/// getter and setter for the proxy USERNAME
		/// </summary>
		public string USER { get { return strUSr; } set { strUSr = value; } }
		/// <summary>
		/// getter and setter for the proxy USER PASSWORD
		/// </summary>
		public string PWD { get { return strPwd; } set { strPwd = value; } }
	}
}
