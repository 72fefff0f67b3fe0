/*
 * Turns a SOAP fault from the document service into an Action that says which user prompt, if any,
 * can resolve it, and runs that prompt through a table of delegates. WSFdkExceptionMgr wraps the
 * fault detail in a SOAP envelope, deserializes it with FdkExceptionBinder limiting the allowed
 * types, and maps each entry's error code to an ActionID. ActionHandler holds a static map from
 * ActionID to delegate, filled with three defaults when the class is first used. A caller can
 * replace these with RegisterDelegate, and HandleAction then runs whichever delegate matches the
 * Action.
 */
namespace GarsaVik.WSException
{
	using System;
	using System.Collections.Specialized;
	using System.Text;
	using System.Xml;
	using System.IO;
	using System.Web.Services.Protocols;
	using System.Runtime.Serialization.Formatters.Soap;
	using System.Runtime.Serialization;
	using System.Reflection;
	using  TalveRa.Define;
	using  TalveRa.WSException;

	using GarsaVik.Webservices;

	using GarsaVik.Helper;

	/// <summary>
	/// Integer keys that link MapException's output to the delegates registered in ActionHandler.
	/// </summary>
	public sealed class ActionID
	{
		public const int OD_APPLY_METADATA			=	0;
		public const int OD_APPLY_WRKFLWPARAM		=	1;
		public const int OD_APPLY_MAKERECORD		=	2;		
	}

	#region  "ActionHandler"
	/*
	 * class to store all the delegates for  instances where user interaction is required
	 * the application using the FDK can register to handle these cases, in a user-friendly 
	 * dialog box.
	 */

	internal sealed class ActionHandler {

		public delegate int ExecuteDelegate(ref TalveRa.DataStructures.CContext cContext,
			ref TalveRa.DataStructures.SessionCtx ctx, ref Object val);
		/// <summary>
		/// Maps each action ID to an ExecuteDelegate; shared by every caller for the life of the
		/// process.
		/// </summary>
		static private HybridDictionary delegateLst;

		/* static constructor to register default actions */
		static ActionHandler(){

			delegateLst		=	new HybridDictionary();
			ExecuteDelegate dlgate;

			dlgate	=	new ExecuteDelegate(GarsaVik.DataProvider.RequiredMetadataDataProvider.GetUserOption);
			delegateLst.Add(ActionID.OD_APPLY_METADATA, dlgate);

			dlgate	=	new ExecuteDelegate(GarsaVik.DataProvider.WorkflowConflictResolutionDataProvider.GetUserOption);
			delegateLst.Add(ActionID.OD_APPLY_WRKFLWPARAM, dlgate);

			dlgate	=	new ExecuteDelegate(GarsaVik.DataProvider.MakeRecordDataProvider.GetUserOption);
			delegateLst.Add(ActionID.OD_APPLY_MAKERECORD, dlgate);
		
		}

		/// <summary>
		/// Replaces an existing delegate for the ID or adds a new one, so registering twice never
		/// throws a duplicate-key error.
		/// </summary>
		static public void RegisterDelegate(int iAction, ExecuteDelegate dlg){
			if(delegateLst.Contains(iAction)){
				delegateLst[iAction]	=	dlg;
			}
			else{
				delegateLst.Add(iAction, dlg);
			}
		}

		static public void UnRegisterDelegate(int iAction){
			if(delegateLst.Contains(iAction)){
				delegateLst.Remove(iAction);
			}
		}

		/// <summary>
		/// When no delegate is registered for the action, nothing runs and WSF_SUCCESS is returned,
		/// so callers cannot tell an unhandled action from a handled one.
		/// </summary>
		static public int HandleAction(ref TalveRa.DataStructures.CContext cContext,
			ref TalveRa.DataStructures.SessionCtx ctx, ref GarsaVik.WSException.Action act){
			
			int	iRetValue	=	ErrorCode.WSF_SUCCESS;

			if(delegateLst.Contains(act.ACTION)){

				// A property cannot be passed by ref, so the parameter is copied to a local and
				// written back after the call, letting the delegate swap in a new object.
				Object param	=	act.PARAM;

				iRetValue		=	((ExecuteDelegate)delegateLst[act.ACTION]).Invoke(ref cContext, ref ctx, ref param);

				act.PARAM		=	param;
			}
			return iRetValue;	
		}
	}

	#endregion	

	#region "Action"

	internal sealed class Action
	{
		private	int iAction;
		/// <summary>
		/// Holds the FdkExceptionEntry that MapException packs with the action.
		/// </summary>
		private Object objParam;
		/*
		 * here objParam will be a struct or a self defined class. The parameters would be packed in such 
		 * struct or class. Should be declared public (of course).
		 */
		public Action(int Action, Object param)		{
			iAction	=	Action;
			objParam=	param;
		}

		public	int ACTION{
			get{
				return iAction;
			}
			set{
				iAction	=	value;
			}
		}

		public	Object PARAM{
			get{
				return objParam;
			}
			set{
				objParam=	value;
			}
		}

		private void SetAction(int Action, Object param){
			iAction	=	Action;
			objParam=	param;
		}	
	}
	#endregion

	#region "WSFdkExceptionMgr"
	/*
	 * Utility class 	
	 * 
	 * Handles SoapException 
	 * 1. calls Deserialize to unpack the SOAP Message as FDKException class instance ( reverse of serialization )
	 * 2. maps the FDKException to a WSException instance
	 * 3. call the ActionHandler if user interaction is required to resolve such WSException
	 */
	
	internal sealed class WSFdkExceptionMgr{

		static public FdkException GetFdkException(System.Web.Services.Protocols.SoapException soapExp)
		{
			return Deserialize(soapExp.Detail.InnerXml);
		}

		/// <summary>
		/// Returns null when the exception's entry array is empty. With several entries each one is
		/// mapped in turn, so the last entry's action is kept. Any entry with a code outside the
		/// switch throws instead.
		/// </summary>
		static public Action TranslateExceptionToAction(SoapException soapExp){

			Action action		=	null;
			FdkException fdkExp	=	Deserialize(soapExp.Detail.InnerXml);
		
			if(fdkExp.exceptionEntries != null)	{
				MapException(ref action, fdkExp.exceptionEntries);
			}
			else{
			 
				// With no entry array, the top-level exception is turned into a single entry so
				// the same mapping applies.
				FdkExceptionEntry entry	=	ClientUtils.FdkExceptionToEntry(fdkExp);
				MapException(fdkExp.detailedErrorCode, ref action, entry);
			}
			return	action;
		}


		static private void MapException(string strExp, ref Action action, FdkExceptionEntry entry){

			int iRetValue;	///	error code in integer representation

			// An unknown code string gives null and falls through to the unexpected-error throw,
			// which carries that string. A known code that has no prompt throws with its own
			// numeric code and an empty message.
			object errCode	=	FdkErrorCodes.GetValue(strExp);				
			if(errCode != null){
				iRetValue = (int)errCode;
 				switch(iRetValue){
					
					case	FdkErrorCodes.ORACLE_FDK_METADATA_REQUIRED:
					case	FdkErrorCodes.ORACLE_FDK_METADATA_ATTRIBUTE_REQUIRED:
						action	=	new GarsaVik.WSException.Action(ActionID.OD_APPLY_METADATA, entry);
						break;
					case	FdkErrorCodes.ORACLE_FDK_WORKFLOW_PARAMETER_PROMPT_REQUIRED:
						action	=	new GarsaVik.WSException.Action(ActionID.OD_APPLY_WRKFLWPARAM, entry);
						break;

					default:
						throw	new TalveRa.WSException.WSFrameworkException(iRetValue, "");
				}
				return;
			}
			throw new TalveRa.WSException.WSFrameworkException(FdkErrorCodes.ORACLE_FDK_UNEXPECTED_ERROR, strExp);
		}

		/// <summary>
		/// Each call overwrites action, so for entries A then B, B's action is the one returned.
		/// </summary>
		static private void MapException(ref Action action, FdkExceptionEntry[] entries){

			if(entries != null)
				for(int i = 0; i < entries.Length; ++i)
					MapException(entries[i].detailedErrorCode, ref action, entries[i]);		
		}

		/// <summary>
		/// The fault detail alone is not a full SOAP message, so it is enveloped before
		/// SoapFormatter can read it.
		/// </summary>
		static private FdkException	Deserialize(string strFaultXML){

			FdkException fdkExp		=	null;

			try{
				
				SoapFormatter formatter	=	new SoapFormatter();
										/*
										 * A SOAP Envelope is formed by envloping the XML body as 
										 * soap faulted XML.
										 */
				EnvelopeFault(ref strFaultXML);

				MemoryStream	faultXMLStream 
								=	new MemoryStream();

				XmlTextWriter	xmlWriter
								=	new XmlTextWriter(faultXMLStream	,
													System.Text.Encoding.UTF8);
				// WriteRaw copies the text without escaping, and Flush pushes it into the stream
				// before it is read.
				xmlWriter.WriteRaw(strFaultXML);
				xmlWriter.Flush();
				// The writer leaves the position at the end; without rewinding, Deserialize would
				// read nothing.
				faultXMLStream.Seek(0,SeekOrigin.Begin);

				// Without the binder, the formatter could not resolve the service's XML namespaces
				// to CLR types.
				formatter.Binder	=	new FdkExceptionBinder();
				fdkExp	=	(FdkException)formatter.Deserialize(faultXMLStream);				 

				xmlWriter.Close();
				faultXMLStream.Close(); 
			}
			catch{
				throw;
			}
			
			return fdkExp;
		}

		/// <summary>
		/// Adds an XML declaration, the envelope, schema, instance and encoding prefixes, and a
		/// Body element around the given fragment, then replaces the caller's string with the
		/// result.
		/// </summary>
		static	private void EnvelopeFault(ref string strXML){
			
			string strEnv = "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + 
				"<soapenv:Envelope xmlns:soapenv=\"http://schemas.xmlsoap.org/soap/envelope/\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:soapenc=\"http://schemas.xmlsoap.org/soap/encoding/\">" +
				"<soapenv:Body>";

			strEnv += strXML;

			strEnv += "</soapenv:Body></soapenv:Envelope>";

			strXML = strEnv;
		}
	}

	#endregion
	#region	"FdkExceptionBinder"
						/*
						 * This class overrides BindtoType to support Fdk Exception types as defined in 
						 * artifactdocs.wsdl
						 * 
						 */

	internal sealed class FdkExceptionBinder: SerializationBinder {
	
		/// <summary>
		/// SoapFormatter passes the XML namespace of each element type as assemblyName. Any type
		/// not listed here throws, so only these classes can be built from a fault.
		/// </summary>
		public override Type BindToType(String assemblyName, String typeName) {

			if (assemblyName.Equals("http://xmlns.oracle.com/content/ws")) {

				switch(typeName) {

					// Both names bind to FdkException so the root element deserializes whichever
					// name it carries.
					case "fault":
					case "FdkException":
						return typeof(FdkException);
					case "FdkExceptionEntry":
						return typeof(FdkExceptionEntry);
					case "ArrayOfFdkExceptionEntry":
						return typeof(FdkExceptionEntry[]);
					case "NamedValue":
						return typeof(NamedValue);
					case "ArrayOfNamedValue":
						return typeof(NamedValue[]);
					case "Item":
						return typeof(Item);
					case "ArrayOfItem":
						return typeof(Item[]);
					case "NamedValueSet":
						return typeof(NamedValueSet);
					case "ArrayOfNamedValueSet":
						return typeof(NamedValueSet[]);
				
				}								
			}

			// An Axis hostname element in the detail is read as a plain string.
			if(assemblyName.Equals("http://xml.apache.org/axis/")) {
				if((typeName == "hostname")) {
					return typeof(string);
				}
			}

			throw new SerializationException(String.Format("Unexpected SOAP type '{0}' from namespace '{1}'.", typeName, assemblyName));
		}
	}
	
	#endregion
}
