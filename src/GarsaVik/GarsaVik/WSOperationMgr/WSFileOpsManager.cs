using System;
using System.Runtime.Remoting;
using System.Web.Services.Protocols;
using System.Collections;
using System.Collections.Specialized;
using GarsaVik.Helper;
using GarsaVik.Helper.Logging;
using GarsaVik.Webservices;
using GarsaVik.WSException;
using GarsaVik.WebserviceWrappers;
using TalveRa.Define;
using TalveRa.Interface;
using TalveRa.WSException;
using TalveRa.DataStructures;
using Talvato;
using Action = GarsaVik.WSException.Action;

//--------------------------------------------------------------------
// File Operation - Rename, Move, Copy, Delete, applyMetaData, applyWorkflow
//--------------------------------------------------------------------

namespace GarsaVik.WSOperationMgr
{
	/// <summary>
	/// Implements the file operations interface exposed to the interop layer.
	/// </summary>
	public sealed class WSFileOpsManager : MarshalByRefObject, IWSFileOpsManager
	{
		//--------------------------------------------------------------------------------
		//	Private Method Section	
		//--------------------------------------------------------------------------------

		private void CreatePathForWebservice(ref CContext cContext, ref string strPath, ref string strUIPath)
		{
			// WS path = SRVDIR + UI path - REMOVEWSPATH
			strUIPath = strPath;
			// The UI path is kept in strUIPath before the server root is prefixed. The removal
			// counts from the start of the combined string. For example, SRVDIR "/Enterprise" (11
			// characters), UI path "/Docs/a.txt" and an 11-character REMOVEWSPATH give
			// "/Docs/a.txt". If REMOVEWSPATH is longer than the combined path, Remove throws.
			strPath = cContext.SRVDIR + strPath;
			strPath = strPath.Remove(0, cContext.REMOVEWSPATH.Length);
		}

		/// <summary>
		/// This function applies metadata to this file.
		/// </summary>
		/// <param name="cContext"></param>
		/// <param name="ctx"></param>
		/// <param name="savedParam"></param>
		/// <param name="param"></param>
		private int ApplyMetaData(ref CContext cContext, SessionCtx ctx, ref NamedValue[] savedParam, Param param)
		{
			int			iErr = ErrorCode.WSF_SUCCESS;
			FileManagerServiceWrapper fileMgr = WSManager.GetFileManager(ref cContext);

			// When nothing is saved yet, the handler's array itself becomes savedParam, without a
			// copy. Otherwise the earlier values stay first and the new ones are appended: a saved
			// NAME and DESTFOLDER (2) plus 3 from the handler give 5. Because savedParam is passed
			// by ref, each pass of the Copy or Move retry loop grows the caller's array further.
			if(savedParam == null)
			{
				savedParam = (NamedValue[])param.WPARAM;
			}
			else //copy the array if not null
			{
				NamedValue[] nNewArray = new NamedValue[savedParam.Length + ((NamedValue[])param.WPARAM).Length];
				savedParam.CopyTo(nNewArray,0);
				((NamedValue[])param.WPARAM).CopyTo(nNewArray,	savedParam.Length);
				savedParam = nNewArray;
			}

			ctx.LogStream += "\r\n-->ApplyMetaData START**";
			// Each branch reissues the server call with the combined values. UPLOAD updates the
			// existing file when FILEID is not -1 and otherwise creates it; MOVE and COPY repeat
			// the original request for APPLYID. Any other operation, DELETE included, makes no
			// call and returns 25004.
			if(ctx.OPERATION.CompareTo(OPERATIONS.UPLOAD.ToString()) == 0)
			{
				//change the metadata with this new setting if file exist
				if(ctx.FILEID != -1)
				{
					fileMgr.updateDocument(ctx.FILEID, savedParam, null);
					// The update is still sent when no saved definition is set; the result is then
					// 25008 instead of 25000.
					if(ctx.DOCDEFID == 0)
						iErr = ErrorCode.WSF_UPLOADAGAIN;
				}
				else //since file does not exist create the file with metadata
					fileMgr.createDocument(savedParam, null, null);
			}
			else if(ctx.OPERATION.CompareTo(OPERATIONS.MOVE.ToString()) == 0)
			{
				NamedValueSet[] namedValueSetArray = WsUtil.newNamedValueSetArray(savedParam);
				fileMgr.move(new long[]{ctx.APPLYID}, null, namedValueSetArray);
			}
			else if(ctx.OPERATION.CompareTo(OPERATIONS.COPY.ToString()) == 0)
			{
				NamedValueSet[] namedValueSetArray = WsUtil.newNamedValueSetArray(savedParam);
				fileMgr.copy(new long[]{ctx.APPLYID}, null, namedValueSetArray);
			}
			else
				iErr = ErrorCode.WSF_UNSUPPORTED;

			ctx.LogStream += "**ApplyMetaData END<--\r\n";
			return iErr;
		}


		/// <summary>
		/// This function applies workflow param to this file.
		/// </summary>
		/// <param name="ctx"></param>
		/// <param name="savedParam"></param>
		/// <param name="param"></param>
		private int ApplyWorkflowParam(ref CContext cContext, SessionCtx ctx, ref NamedValue[] savedParam, Param param)
		{
			// Only an unknown operation changes the result, to 25004; every call that reaches the
			// server returns 25007.
			int			iErr = ErrorCode.WSF_SUBMITTEDFORWRKFLW;
			GarsaVik.WebserviceWrappers.FileManagerServiceWrapper fileMgr = GarsaVik.Helper.WSManager.GetFileManager(ref cContext);

			ctx.LogStream += "\r\n-->ApplyWorkflowParam START**";
			if(ctx.OPERATION.CompareTo(OPERATIONS.UPLOAD.ToString()) == 0)
			{
				// On upload the saved values go as metadata and the handler's values as the
				// workflow argument. A document is always created, whether or not FILEID names an
				// existing file.
				fileMgr.createDocument(savedParam, (NamedValue[])param.WPARAM, null);
			}
			else if(ctx.OPERATION.CompareTo(OPERATIONS.MOVE.ToString()) == 0)
			{
				NamedValueSet[] namedValueSetArray = GarsaVik.Helper.WsUtil.newNamedValueSetArray(savedParam);
				fileMgr.move(new long[]{ctx.APPLYID}, (NamedValue[])param.WPARAM, namedValueSetArray);
			}
			else if(ctx.OPERATION.CompareTo(OPERATIONS.COPY.ToString()) == 0)
			{
				NamedValueSet[] namedValueSetArray = GarsaVik.Helper.WsUtil.newNamedValueSetArray(savedParam);
				fileMgr.copy(new long[]{ctx.APPLYID}, (NamedValue[])param.WPARAM, namedValueSetArray);
			}
			else if(ctx.OPERATION.CompareTo(OPERATIONS.DELETE.ToString()) == 0)
			{
				fileMgr.delete(new long[]{ctx.APPLYID}, (NamedValue[])param.WPARAM, null);
			}
			else
				iErr = ErrorCode.WSF_UNSUPPORTED;
			ctx.LogStream += "**ApplyWorkflowParam END<--\r\n";
			return iErr;
		}


		/// <summary>
		/// Save metadata, apply workflow param or make a record of this file
		/// </summary>
		/// <param name="iAction"></param>
		/// <param name="param"></param>
		private int ApplyFileOpsAction(ref CContext cContext, SessionCtx ctx, ref NamedValue[] savedParam, int iAction, Param param)
		{
			int			iErr = ErrorCode.WSF_SUCCESS;
			// Action codes: 0 applies metadata, 1 applies workflow values, 2 makes a record; any
			// other code throws 25003. Case 2 leaves the result at 25000.
			switch(iAction)
			{
				case ActionID.OD_APPLY_METADATA:
					iErr = ApplyMetaData(ref cContext, ctx, ref savedParam, param);
					break;

				case ActionID.OD_APPLY_WRKFLWPARAM:
					iErr = ApplyWorkflowParam(ref cContext, ctx, ref savedParam, param);
					break;

				case ActionID.OD_APPLY_MAKERECORD:
				{
					RecordsManagerServiceWrapper recordsMgr = GarsaVik.Helper.WSManager.GetRecordsManager(ref cContext);
					// For a record the handler must leave a Hashtable in WPARAM with a boxed long
					// under "PARENTID" and a NamedValue[] under "NV". Any other numeric type under
					// "PARENTID" fails the unboxing cast.
					Hashtable recData = (Hashtable)param.WPARAM;
					recordsMgr.makeRecord((long)recData["PARENTID"], ctx.FILEID, (NamedValue[])recData["NV"], null);
					break;
				}

				default:
					throw new WSFrameworkException(ErrorCode.WSF_UNKNOWNERROR, "");
			}
			return iErr;
		}

		//--------------------------------------------------------------------------------
		//	End of Private Method Section	
		//--------------------------------------------------------------------------------


		//--------------------------------------------------------------------
		// Operation 1
		// ODMA Rename : Rename the server file according to the path and renamed
		//     the server side. This doesn't differentiate document/record/folder etc...
		//     WS error=25003, DRARONIA error=25001
		// ODMA Copy : Copy is not successful if the file is locked by another person and
		//	   get "Document is in use" FDK error
		//     WS error=25006, DRARONIA error=25001
		// ODMA Move : Move is not successful if the file is locked by another person and
		//	   get "Document is in use" FDK error
		//     WS error=25007, DRARONIA error=25001
		// ODMA Delete : Delete is not successful if the file is locked by another person and
		//	   get "Document is in use" FDK error
		//     WS error=25007, DRARONIA error=25001
		//--------------------------------------------------------------------

		//    Pre-Condition:	  1) connection client object must exist.

		//    Post-Condition:	If error is returned, nothing need to be done.
		//						If success is returned, the file server side is changed with the new renamed destination
		//--------------------------------------------------------------------

		public int Rename(ref CContext cContext, string strDstPath, string strSrcPath)
		{
			SessionCtx ctx = new SessionCtx();
			CreatePathForWebservice(ref cContext, ref strSrcPath, ref ctx.SRCUIPATH);
			ctx.LogStream = "****** Rename START *******";
			ctx.LogStream += "\r\nRename " + strSrcPath + " to " + strDstPath;

			int iErr = ErrorCode.WSF_SUCCESS;
			NamedValue[] objMoveOptions = null;

			try
			{
				// Only the last segment of the destination is used, so "/X/new.doc" gives
				// "new.doc". The destination never goes through CreatePathForWebservice, so its
				// folder part is ignored and the item stays where it is. A path without "/" is
				// taken whole.
				string strRName = strDstPath.Substring(strDstPath.LastIndexOf("/")+1);
				FileManagerServiceWrapper fileMgr = GarsaVik.Helper.WSManager.GetFileManager(ref cContext);
				Item sourceFile = fileMgr.resolvePath(strSrcPath, null);
				if(sourceFile == null)
				{
					iErr = ErrorCode.WSF_DONOTEXIST;
					goto SAFE_EXIT;
				}

				objMoveOptions = WsUtil.newNamedValueArray(new object[,]{{Attributes.NAME, strRName}});
				// The rename is sent as a NAME update through updateFolder for any item type,
				// documents included.
				fileMgr.updateFolder(sourceFile.id, objMoveOptions, null);
			}
			catch(Exception exp)
			{
				iErr = ErrorCode.WSF_FAILURE;
				CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Rename");
			}
SAFE_EXIT:
			ctx.LogStream += "\r\nReturn=" + iErr + "\r\n";
			ctx.LogStream += "****** Rename END *******";
			WSFrameworkLogger.Write(cContext.LOGFILE, ctx.LogStream);
			return iErr;
		}


		//--------------------------------------------------------------------
		//** Local Method Section ***********************************************
		//--------------------------------------------------------------------

		/// <summary>
		/// Copy document using ODMA Web Services.
		/// </summary>
		/// <param name="cContext"></param>
		/// <param name="strDstPath"></param>
		/// <param name="strSrcPath"></param>
		/// <returns></returns>
		public int Copy(ref CContext cContext, string strDstPath, string strSrcPath)
		{
			SessionCtx ctx = new SessionCtx();
			CreatePathForWebservice(ref cContext, ref strDstPath, ref ctx.DSTUIPATH);
			CreatePathForWebservice(ref cContext, ref strSrcPath, ref ctx.SRCUIPATH);
			ctx.LogStream = "****** Copy START *******";
			ctx.LogStream += "\r\nCopy " + strSrcPath + " to " + strDstPath;

			int iErr = ErrorCode.WSF_SUCCESS;
			Action doAction = null;
			NamedValue[] savedParam = null;

			//save context
			ctx.OPERATION = OPERATIONS.COPY.ToString();
			ctx.SRCPATH = strSrcPath;
			ctx.DSTPATH = strDstPath;

			try
			{
				// Splitting "/Docs/a.txt" gives parent "/Docs" and name "a.txt". A path with no
				// "/" makes LastIndexOf return -1 and Substring throw; a trailing "/" gives an
				// empty name.
				string strDest = strDstPath.Substring(0,strDstPath.LastIndexOf("/", strDstPath.Length - 1));
				string strFile = strDstPath.Substring(strDstPath.LastIndexOf("/")+1);

				FileManagerServiceWrapper fileMgr = GarsaVik.Helper.WSManager.GetFileManager(ref cContext);

				// APPLYID and TYPE are stored before the destination is resolved, because
				// ApplyMetaData and ApplyWorkflowParam repeat the copy for APPLYID.
				Item sourceFile = fileMgr.resolvePath(strSrcPath, null);
				if(sourceFile == null)
				{
					if(ctx.WINDOW != null)
						((CTalvato)ctx.WINDOW).CloseUserForm();

					iErr = ErrorCode.WSF_DONOTEXIST;
					goto SAFE_EXIT;
				}
				ctx.APPLYID = sourceFile.id;
				ctx.TYPE	= sourceFile.type;

				Item destFolder = fileMgr.resolvePath(strDest, null);
				if(destFolder == null)
				{
					if(ctx.WINDOW != null)
						((CTalvato)ctx.WINDOW).CloseUserForm();
					return ErrorCode.WSF_DONOTEXIST;
				}
				ctx.SELECTIONID = destFolder.id; 

				// NAME and DESTFOLDER are kept in savedParam so that a retry after a conflict
				// sends the same target along with the values the handler adds.
				savedParam = WsUtil.newNamedValueArray(new object[,]	{{Attributes.NAME,		strFile},
					{Options.DESTFOLDER,	destFolder.id}});
				NamedValueSet[] namedValueSetArray = WsUtil.newNamedValueSetArray(savedParam);

				fileMgr.copy(new long[]{sourceFile.id}, null, namedValueSetArray);
			}
			catch(SoapException se)
			{
				// A SOAP fault from the copy is not treated as failure yet; it is turned into an
				// action that the loop below handles. If the copy succeeds, doAction stays null
				// and the loop leaves at once with 25000.
				try //extract fdk exception and translate to WS action
				{
					doAction = WSFdkExceptionMgr.TranslateExceptionToAction(se);
				}
				catch(Exception exp)
				{
					CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Copy");
				}
			}
			catch(Exception exp)
			{
				CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Copy");
			}

			// Each pass handles one action. The handler runs first, and only on a success code is
			// the action applied, which repeats the copy. A SOAP fault from that repeat becomes
			// the next action and the loop goes round again, so successive conflicts are resolved
			// one at a time. Any other exception or a failure code ends the loop.
			while(true)
			{
				try 
				{
					if(doAction != null)
					{
						iErr = GarsaVik.WSException.ActionHandler.HandleAction(ref cContext, ref ctx, ref doAction);
						if(!ClientUtils.IsSuccessErrorCode(iErr))
							break;

						//Get the Action to apply to the copied file 
						//for Apply Metadata and Apply workflow param
						iErr = ApplyFileOpsAction(ref cContext, ctx, ref savedParam, doAction.ACTION, (Param)doAction.PARAM);
					}
				}
				catch(SoapException se)
				{
					try
					{
						doAction = WSFdkExceptionMgr.TranslateExceptionToAction(se);
					}
					catch(Exception exp)
					{
						CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Copy");
					}
					continue;
				}
				catch(Exception exp)
				{
					CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Copy");
				}
				break;
			}
SAFE_EXIT:
			ctx.LogStream += "\r\nReturn=" + iErr + "\r\n";
			ctx.LogStream += "****** Copy END *******";
			WSFrameworkLogger.Write(cContext.LOGFILE, ctx.LogStream);
			return iErr;
		}


		/// <summary>
		/// Move document using ODMA Web Services.
		/// </summary>
		/// <param name="strDstPath"></param>
		/// <param name="strSrcPath"></param>
		/// <returns></returns>
		public int Move(ref CContext cContext, string strDstPath, string strSrcPath)
		{
			SessionCtx ctx = new SessionCtx();
			CreatePathForWebservice(ref cContext, ref strDstPath, ref ctx.DSTUIPATH);
			CreatePathForWebservice(ref cContext, ref strSrcPath, ref ctx.SRCUIPATH);

			return Move(ref cContext, strDstPath, strSrcPath, ref ctx);
		}
		//--------------------------------------------------------------------------------
		//	Private Method Section	
		//--------------------------------------------------------------------------------

		private int Move(ref CContext cContext, string strDstPath, string strSrcPath, ref SessionCtx ctx)
		{
			// ctx comes by ref so the conflict resolvers can open their wait form before the move.
			// The log and operation are set afresh here, whatever the caller stored.
			ctx.LogStream = "****** Move START *******";
			ctx.LogStream += "\r\nMove " + strSrcPath + " to " + strDstPath;

			int iErr = ErrorCode.WSF_SUCCESS;
			Action doAction = null;
			NamedValue[] savedParam = null;

			//save context
			ctx.OPERATION = OPERATIONS.MOVE.ToString();
			ctx.SRCPATH = strSrcPath;
			ctx.DSTPATH = strDstPath;

			try
			{
				string strDest = strDstPath.Substring(0, strDstPath.LastIndexOf("/", strDstPath.Length - 1));
				string strFile = strDstPath.Substring(strDstPath.LastIndexOf("/")+1);

				FileManagerServiceWrapper fileMgr = GarsaVik.Helper.WSManager.GetFileManager(ref cContext);

				Item sourceFile = fileMgr.resolvePath(strSrcPath, null);
				if(sourceFile == null)
				{
					// In a conflict resolution, ctx.WINDOW is the form opened by the resolver, so
					// it is closed before leaving.
					if(ctx.WINDOW != null)
						((CTalvato)ctx.WINDOW).CloseUserForm();

					iErr = ErrorCode.WSF_DONOTEXIST;
					goto SAFE_EXIT;
				}
				ctx.APPLYID = sourceFile.id;
				ctx.TYPE	= sourceFile.type; 

				Item destFolder = fileMgr.resolvePath(strDest, null);
				if(destFolder == null)
				{
					if(ctx.WINDOW != null)
						((CTalvato)ctx.WINDOW).CloseUserForm();
					return ErrorCode.WSF_DONOTEXIST;
				}
				ctx.SELECTIONID = destFolder.id; 
				savedParam = WsUtil.newNamedValueArray(new object[,]	{{Attributes.NAME, strFile},
					{Options.DESTFOLDER, destFolder.id}});
				NamedValueSet[] namedValueSetArray = WsUtil.newNamedValueSetArray(savedParam);

				fileMgr.move(new long[]{sourceFile.id}, null, namedValueSetArray);
				//got actions, apply the actions if defined otherwise don't do anything
			}
			catch(SoapException se)
			{
				try //extract fdk exception and translate to WS action
				{
					doAction = WSFdkExceptionMgr.TranslateExceptionToAction(se);
				}
				catch(Exception exp)
				{
					CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Move");
				}
			}
			catch(Exception exp)
			{
				CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Move");
			}

			// This is the same retry loop as in Copy, with each applied action repeating the move.
			while(true)
			{
				try 
				{
					if(doAction != null)
					{
						iErr = GarsaVik.WSException.ActionHandler.HandleAction(ref cContext, ref ctx, ref doAction);
						if(!ClientUtils.IsSuccessErrorCode(iErr))
							break;

						//Get the Action to apply to the moved file 
						//for Apply Metadata and Apply workflow param
						iErr = ApplyFileOpsAction(ref cContext, ctx, ref savedParam, doAction.ACTION, (Param)doAction.PARAM);
					}
				}
				catch(SoapException se)
				{
					try
					{
						doAction = WSFdkExceptionMgr.TranslateExceptionToAction(se);
					}
					catch(Exception exp)
					{
						CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Move");
					}
					continue;
				}
				catch(Exception exp)
				{
					CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Move");
				}
				break;
			}
SAFE_EXIT:
			ctx.LogStream += "\r\nReturn=" + iErr + "\r\n";
			ctx.LogStream += "****** Move END *******";
			WSFrameworkLogger.Write(cContext.LOGFILE, ctx.LogStream);
			return iErr;
		}


		/// <summary>
		/// Delete document using ODMA Web Services.
		/// </summary>
		/// <param name="strFilePath"></param>
		/// <returns></returns>
		public int Delete(ref CContext cContext, string strFilePath)
		{
			return Delete(ref cContext, strFilePath, false);
		}

		private int Delete(ref CContext cContext, string strFilePath, bool bShowWaitUI)
		{
			SessionCtx ctx = new SessionCtx();
			CreatePathForWebservice(ref cContext, ref strFilePath, ref ctx.SRCUIPATH);
			ctx.DSTUIPATH = ctx.SRCUIPATH;

			ctx.LogStream = "****** Delete START *******";
			ctx.LogStream += "\r\nDelete " + strFilePath;

			ctx.OPERATION   = OPERATIONS.DELETE.ToString();	//save opr
			ctx.SRCPATH     = strFilePath;					//save source path

			int iErr = ErrorCode.WSF_SUCCESS;
			Action doAction = null;
			NamedValue[] savedParam = null;
			string strPath;
			string strFile;

			//Get LOCK CHECKEDOUT state and Capabilities
			AttributeRequest[] nLockAttrRequest= new AttributeRequest[]{new AttributeRequest(Attributes.LOCK_TYPE),
																		new AttributeRequest(ClientUtils.LOCK_EXCEPTED_USER_NAME),
																		new AttributeRequest(ClientUtils.LOCK_CREATOR_USER_NAME)};
			AttributeRequest[] nAttrRequest 	= new AttributeRequest[]{new AttributeRequest(Attributes.LOCKS, nLockAttrRequest),
																		new AttributeRequest(Attributes.CHECKED_OUT_BY),
																		new AttributeRequest(Attributes.IS_RECORD), 
																		new AttributeRequest(Attributes.CAPABILITIES)};			

			// The path is split outside the try block, so a path with no "/" throws
			// ArgumentOutOfRangeException straight to the caller.
			strPath = strFilePath.Substring(0, strFilePath.LastIndexOf("/", strFilePath.Length - 1));
			strFile = strFilePath.Substring(strFilePath.LastIndexOf("/")+1);
			try
			{
				FileManagerServiceWrapper fileMgr = GarsaVik.Helper.WSManager.GetFileManager(ref cContext);
				Item fileToDelete = GarsaVik.Helper.ClientUtils.GetAttributes(ref fileMgr, nAttrRequest, strFilePath);
				if(fileToDelete != null)
				{
					// FILEID and APPLYID both get the id, since the record step reads FILEID and
					// the workflow step reads APPLYID.
					ctx.FILEID = ctx.APPLYID = fileToDelete.id;
					ctx.TYPE = fileToDelete.type;
				}
				else
					return ErrorCode.WSF_DONOTEXIST;

				//check the return capabilities fields to see if this user can actually delete
				HybridDictionary nReturnAttr = fileToDelete.attributesMap();
				if(nReturnAttr != null)
				{
					// The capability is a bit mask, and the value must be a boxed long for the
					// cast. When the delete bit is missing, FailureReason decides. Any reason
					// except 25499 ends the operation with that code, while 25499 lets the delete
					// be tried and the server's answer decide.
					if((((long)nReturnAttr[Attributes.CAPABILITIES]) & FdkConstants.CAPABILITY_DELETE) != FdkConstants.CAPABILITY_DELETE)
					{
						//User cannot delete 
						if(nReturnAttr != null)
						{
							int iReason = GarsaVik.Helper.ClientUtils.FailureReason(ref nReturnAttr);
							if(iReason != ErrorCode.WSF_UNKNOWN)
							{
								iErr = iReason;
								goto SAFE_EXIT;
							}
						}
					}
				}

				// Only the workflow conflict path asks for the wait form. It is opened before the
				// call so it shows during the delete, and CatchException closes it on failure.
				if(bShowWaitUI)
				{
					if(ctx.WINDOW == null)
						ctx.WINDOW = new CTalvato(null, (int)ConflictType.CONFLICT_WORKFLOW, ref cContext, ref ctx);
				}
				fileMgr.delete(new long[]{fileToDelete.id}, null, null);
			}
			catch(SoapException se)
			{
				try //extract fdk exception and translate to WS action
				{
					doAction = WSFdkExceptionMgr.TranslateExceptionToAction(se);
				}
				catch(Exception exp)
				{
					CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Delete");
				}
			}
			catch(Exception exp)
			{
				CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Delete");
			}

			// Unlike Copy and Move, there is no retry loop: one action is handled, and a fault
			// from applying it goes to CatchException. For DELETE only action 1 makes a server
			// call; action 0 returns 25004.
			try
			{
				if(doAction != null)
				{
					iErr = GarsaVik.WSException.ActionHandler.HandleAction(ref cContext, ref ctx, ref doAction);
					if(!ClientUtils.IsSuccessErrorCode(iErr))
						goto SAFE_EXIT;

					//Get the Action to apply to the deleted file 
					//for Apply Metadata and Apply workflow param
					iErr = ApplyFileOpsAction(ref cContext, ctx, ref savedParam, doAction.ACTION, (Param)doAction.PARAM);
				}
			}
			catch(Exception exp)
			{
				CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "Delete");
			}

SAFE_EXIT:
			ctx.LogStream += "\r\nReturn=" + iErr + "\r\n";
			ctx.LogStream += "****** Delete END *******";
			WSFrameworkLogger.Write(cContext.LOGFILE, ctx.LogStream);
			return iErr;

		}


		/// <summary>  
		/// Resolves a metadata conflict on upload by applying the saved
		/// document definition to the remote file.
		/// </summary>
		/// <param name="lDocID"></param>
		/// <param name="strRemoteFilePath"></param>
		/// <returns></returns>
		public int ResolveMetadataConflictOnUpload(ref CContext cContext, long lDocID, string strRemoteFilePath)
		{
			SessionCtx ctx = new SessionCtx();
			CreatePathForWebservice(ref cContext, ref strRemoteFilePath, ref ctx.SRCUIPATH);
			ctx.DSTUIPATH = ctx.SRCUIPATH;

			ctx.LogStream = "****** ResolveMetadataConflictOnUpload START *******";
			ctx.LogStream += "\r\nResolveMetadataConflictOnUpload " + strRemoteFilePath;

			int iErr = ErrorCode.WSF_SUCCESS;
			Action doAction = null;
			Item destFolder = null;
			NamedValue[] savedParam = null;

			//save context
			ctx.OPERATION   = OPERATIONS.UPLOAD.ToString();
			ctx.DOCDEFID	= lDocID;
			ctx.SRCPATH     = strRemoteFilePath;
			ctx.TYPE		= TalveRa.Define.ItemTypes.DOCUMENT;

			string strPath, strFile;
			strPath = strRemoteFilePath.Substring(0, strRemoteFilePath.LastIndexOf("/", strRemoteFilePath.Length - 1));
			strFile = strRemoteFilePath.Substring(strRemoteFilePath.LastIndexOf("/")+1);
			// The wait form is opened before any server call. The early return below and
			// CatchException close it.
			ctx.WINDOW = new CTalvato(null, (int)ConflictType.CONFLICT_METADATA, ref cContext, ref ctx);

			try
			{
				FileManagerServiceWrapper fileMgr = GarsaVik.Helper.WSManager.GetFileManager(ref cContext);

				// Action 0 is fixed. The handler runs first, and only on a success code is the
				// metadata applied.
				Action doPostUploadAction = new Action(ActionID.OD_APPLY_METADATA, null);
				Item remoteFile = fileMgr.resolvePath(strRemoteFilePath, null);
				if(remoteFile != null)
					ctx.FILEID = remoteFile.id;

				//dest folder
				destFolder = fileMgr.resolvePath(strPath, null);
				if(destFolder == null)
				{
					if(ctx.WINDOW != null)
						((CTalvato)ctx.WINDOW).CloseUserForm();

					return ErrorCode.WSF_DONOTEXIST;
				}
				ctx.SELECTIONID = destFolder.id; 

				//file already exist, update file instead of file creation,
				//add in update options, an extra param ODWSFWOAF.WSConstants.USE_SAVED_DEFINITION as per ODMA rule,
				//if update arg is empty, it actually still override the metadata with default again
				if((ctx.DOCDEFID != 0) && (ctx.FILEID != -1))
				{
					// An existing file needs only the saved definition. A new file also needs
					// DESTFOLDER, because createDocument is given no other destination. With
					// DOCDEFID 0, savedParam stays null, so ApplyMetaData uses the handler's
					// values alone and, for an existing file, returns 25008.
					savedParam = WsUtil.newNamedValueArray(new object[,]	{{Options.USE_SAVED_DEFINITION,		ctx.DOCDEFID}});
				} 
				else if((ctx.DOCDEFID != 0) && (ctx.FILEID == -1))
				{
					savedParam = WsUtil.newNamedValueArray(new object[,]	{{Options.USE_SAVED_DEFINITION,		ctx.DOCDEFID},
						{Options.DESTFOLDER,				destFolder.id}});
				}
				else
				{
					ctx.LogStream += "\r\n DOC DEF ID IS NULL";
				}

				iErr = GarsaVik.WSException.ActionHandler.HandleAction(ref cContext, ref ctx, ref doPostUploadAction);
				if(!ClientUtils.IsSuccessErrorCode(iErr))
					goto SAFE_EXIT;

				//Apply Metadata
				iErr = ApplyFileOpsAction(ref cContext, ctx, ref savedParam, doPostUploadAction.ACTION, (Param)doPostUploadAction.PARAM);
			}
			catch(SoapException se)
			{
				try //extract fdk exception and translate to WS action
				{
					doAction = WSFdkExceptionMgr.TranslateExceptionToAction(se);
				}
				catch(Exception exp)
				{
					CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "ResolveMetadataConflictOnUpload");
				}
			}
			catch(Exception exp)
			{
				CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "ResolveMetadataConflictOnUpload");
			}

			try
			{
				if(doAction != null)
				{
					ctx.WINDOW  = null; //prevent a new wait window
					iErr = GarsaVik.WSException.ActionHandler.HandleAction(ref cContext, ref ctx, ref doAction);
					if(!ClientUtils.IsSuccessErrorCode(iErr))
						goto SAFE_EXIT;

					//Get the Action to apply to the uploaded file 
					//for Apply Metadata and Apply workflow param
					iErr = ApplyFileOpsAction(ref cContext, ctx, ref savedParam, doAction.ACTION, (Param)doAction.PARAM);
				}
			}
			catch(Exception exp)
			{
				CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "ResolveMetadataConflictOnUpload");
			}

SAFE_EXIT:
			ctx.LogStream += "\r\nReturn=" + iErr + "\r\n";
			ctx.LogStream += "****** ResolveMetadataConflictOnUpload END *******";
			WSFrameworkLogger.Write(cContext.LOGFILE, ctx.LogStream);

			return iErr;
		}


		/// <summary>
		/// Move document using ODMA Web Services.
		/// This is delegator for a metadata conflict resolution.
		/// </summary>
		/// <param name="strDestPath"></param>
		/// <param name="strSrcPath"></param>
		/// <returns></returns>
		public int ResolveMetadataConflictOnMove(ref CContext cContext, string strDestPath, string strSrcPath)
		{
			SessionCtx ctx = new SessionCtx();
			CreatePathForWebservice(ref cContext, ref strDestPath, ref ctx.DSTUIPATH);
			CreatePathForWebservice(ref cContext, ref strSrcPath, ref ctx.SRCUIPATH);
			ctx.OPERATION   = OPERATIONS.MOVE.ToString();	
			// ctx is handed to Move by ref, so the form opened here is closed by Move's early
			// returns and by CatchException.
			ctx.WINDOW = new CTalvato(null, (int)ConflictType.CONFLICT_METADATA, ref cContext, ref ctx);

			return Move(ref cContext, strDestPath, strSrcPath, ref ctx);
		}

		/// <summary>
		/// Move document using ODMA Web Services.
		/// This is delegator for a workflow conflict resolution.
		/// </summary>
		/// <param name="strDestPath"></param>
		/// <param name="strSrcPath"></param>
		/// <returns></returns>
		public int ResolveWorkflowConflictOnMove(ref CContext cContext, string strDestPath, string strSrcPath)
		{
			SessionCtx ctx = new SessionCtx();
			CreatePathForWebservice(ref cContext, ref strSrcPath, ref ctx.SRCUIPATH);
			CreatePathForWebservice(ref cContext, ref strDestPath, ref ctx.DSTUIPATH);
			ctx.OPERATION   = OPERATIONS.MOVE.ToString();	
			// This is the same hand-over as the metadata resolver, with the form created with 1
			// instead of 0.
			ctx.WINDOW = new CTalvato(null, (int)ConflictType.CONFLICT_WORKFLOW, ref cContext, ref ctx);

			return Move(ref cContext, strDestPath, strSrcPath, ref ctx);
		}

		/// <summary>
		/// Resolves a workflow conflict on upload by creating the remote file
		/// with the saved document definition and the workflow param.
		/// </summary>
		/// <param name="lDocID"></param>
		/// <param name="strRemoteFilePath"></param>
		/// <returns></returns>
		public int ResolveWorkflowConflictOnUpload(ref CContext cContext, long lDocID, string strRemoteFilePath)
		{
			SessionCtx ctx = new SessionCtx();
			CreatePathForWebservice(ref cContext, ref strRemoteFilePath, ref ctx.SRCUIPATH);
			ctx.DSTUIPATH = ctx.SRCUIPATH;

			ctx.LogStream = "****** ResolveWorkflowConflictOnUpload START *******";
			ctx.LogStream += "\r\nResolveWorkflowConflictOnUpload " + strRemoteFilePath;

			int iErr = ErrorCode.WSF_SUCCESS;
			Item destFolder = null;
			NamedValue[] savedParam = null;

			//save context
			ctx.OPERATION   = OPERATIONS.UPLOAD.ToString();	
			ctx.DOCDEFID	= lDocID;
			ctx.SRCPATH     = strRemoteFilePath;
			ctx.TYPE		= TalveRa.Define.ItemTypes.DOCUMENT;

			string strPath, strFile;
			strPath = strRemoteFilePath.Substring(0, strRemoteFilePath.LastIndexOf("/", strRemoteFilePath.Length - 1));
			strFile = strRemoteFilePath.Substring(strRemoteFilePath.LastIndexOf("/")+1);
			ctx.WINDOW = new CTalvato(null, (int)ConflictType.CONFLICT_WORKFLOW, ref cContext, ref ctx);
		
			try
			{
				FileManagerServiceWrapper fileMgr = GarsaVik.Helper.WSManager.GetFileManager(ref cContext);

				// Action 1 makes ApplyWorkflowParam create the document with savedParam as
				// metadata and the handler's values as workflow, so a saved definition is
				// required. Without one, the 25004 thrown below is rethrown by CatchException to
				// the caller.
				Action doPostUploadAction = new Action(ActionID.OD_APPLY_WRKFLWPARAM, null);

				//dest folder
				destFolder = fileMgr.resolvePath(strPath, null);
				if(destFolder == null)
				{
					if(ctx.WINDOW != null)
						((CTalvato)ctx.WINDOW).CloseUserForm();

					return ErrorCode.WSF_DONOTEXIST;
				}
				ctx.SELECTIONID = destFolder.id; 

				//file already exist, update file instead of file creation,
				//add in update options, an extra param ODWSFWOAF.WSConstants.USE_SAVED_DEFINITION as per ODMA rule,
				//if update arg is empty, it actually still override the metadata with default again
				if(ctx.DOCDEFID != 0)
				{
					savedParam = WsUtil.newNamedValueArray(new object[,]	{{Options.USE_SAVED_DEFINITION,		ctx.DOCDEFID},
						{Options.DESTFOLDER,				destFolder.id}});
				}
				else
				{
					throw new WSFrameworkException(ErrorCode.WSF_UNSUPPORTED, "Docdefid is null");
				}

				iErr = GarsaVik.WSException.ActionHandler.HandleAction(ref cContext, ref ctx, ref doPostUploadAction);
				if(!ClientUtils.IsSuccessErrorCode(iErr))
					goto SAFE_EXIT;

				//Apply workflow param
				iErr = ApplyFileOpsAction(ref cContext, ctx, ref savedParam, doPostUploadAction.ACTION, (Param)doPostUploadAction.PARAM);
			}
			catch(Exception exp)
			{
				// There is a single catch here, so a SOAP fault is not translated into an action
				// but mapped to a framework code by CatchException.
				CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "ResolveWorkflowConflictOnUpload");
			}
SAFE_EXIT:
			ctx.LogStream += "\r\nReturn=" + iErr + "\r\n";
			ctx.LogStream += "****** ResolveWorkflowConflictOnUpload END *******";
			WSFrameworkLogger.Write(cContext.LOGFILE, ctx.LogStream);

			return iErr;
		}

		/// <summary>
		/// Delete document using ODMA Web Services.
		/// </summary>
		/// <param name="strFilePath"></param>
		/// <returns></returns>
		public int ResolveWorkflowConflictOnDelete(ref CContext cContext, string strFilePath)
		{
			// Mainly used to apply move/delete workflow.  NO metadata involvement
			return Delete(ref cContext, strFilePath, true);
		}

		/// <summary>
		/// Makerecord using ODMA Web Services
		/// </summary>
		/// <param name="strRemoteFilePath"></param>
		/// <returns></returns>
		public int MakeRecord(ref CContext cContext, string strRemoteFilePath)
		{
			SessionCtx ctx = new SessionCtx();
			CreatePathForWebservice(ref cContext, ref strRemoteFilePath, ref ctx.SRCUIPATH);
			ctx.DSTUIPATH = ctx.SRCUIPATH;

			ctx.LogStream = "****** MakeRecord START *******";
			ctx.LogStream += "\r\nMakeRecord " + strRemoteFilePath;


			//Get File ID and Type
			AttributeRequest[] nRequestedAttributesRaw = new AttributeRequest[]
				{
					new AttributeRequest(Attributes.CAN_RECORDIZE)
				};

			int iErr = ErrorCode.WSF_SUCCESS;
			bool bCanRecordize = false;
			NamedValue[] savedParam = null;

			string strPath, strFileName;
			strPath = strRemoteFilePath.Substring(0, strRemoteFilePath.LastIndexOf("/", strRemoteFilePath.Length - 1));
			strFileName = strRemoteFilePath.Substring(strRemoteFilePath.LastIndexOf("/")+1);

			try
			{
				FileManagerServiceWrapper fileMgr = WSManager.GetFileManager(ref cContext);
				Item remoteFile = GarsaVik.Helper.ClientUtils.GetAttributes(ref fileMgr, nRequestedAttributesRaw, strRemoteFilePath);
				if(remoteFile != null)
				{
					// The file id is stored as both FILEID and SELECTIONID; makeRecord reads
					// FILEID.
					ctx.FILEID = ctx.SELECTIONID = remoteFile.id;
				}
				else
					return ErrorCode.WSF_DONOTEXIST;

				//then do getAttribute
				HybridDictionary nAttrCollection = remoteFile.attributesMap();
				if(nAttrCollection != null)
				{
					// CAN_RECORDIZE must be a boxed bool. A false value returns 25009 before any
					// handler runs. When the attribute map is null, the check is skipped and the
					// record is attempted anyway.
					bCanRecordize = (bool)nAttrCollection[Attributes.CAN_RECORDIZE];
					if(bCanRecordize == false)
						return ErrorCode.WSF_CANNOTRECORDIZE;
				}
				//finished attribute get, now make the record
				Action doMakeRecordAction = new Action(ActionID.OD_APPLY_MAKERECORD, null);
				iErr = GarsaVik.WSException.ActionHandler.HandleAction(ref cContext, ref ctx, ref doMakeRecordAction);
				if(!ClientUtils.IsSuccessErrorCode(iErr))
					goto SAFE_EXIT;

				//Make record
				iErr = ApplyFileOpsAction(ref cContext, ctx, ref savedParam, doMakeRecordAction.ACTION, (Param)doMakeRecordAction.PARAM);
			}
			catch(Exception exp)
			{
				CatchException(ctx, exp, cContext.LOGFILE, ref ctx.LogStream, "MakeRecord");
			}
SAFE_EXIT:
			ctx.LogStream += "\r\nReturn=" + iErr + "\r\n";
			ctx.LogStream += "****** MakeRecord END *******";
			WSFrameworkLogger.Write(cContext.LOGFILE, ctx.LogStream);
			return iErr;
		}

		//pre: The path is absolute path
		public int CalculateSizeOnURL(ref CContext cContext, string path, ref float size, ref int doccount)
		{
			// The total is summed in bytes and handed back as a float in KB, which above 2^24 KB
			// (16 GB) can no longer hold every whole KB.
			long    size_long = 0;
			doccount    = 0;

			try
			{
				FileManagerServiceWrapper fileMgrService = GarsaVik.Helper.WSManager.GetFileManager(ref cContext);
				GarsaVik.Webservices.Search.SearchManagerService searchMgrService = GarsaVik.Helper.WSManager.GetSearchManager(ref cContext);

                GarsaVik.Webservices.Search.AttributeRequest[] nRequestedAttributesRaw = new GarsaVik.Webservices.Search.AttributeRequest[1];
                nRequestedAttributesRaw[0]                  = new GarsaVik.Webservices.Search.AttributeRequest();
                nRequestedAttributesRaw[0].attributeName    = "SIZE";

                // The path is used as given, only with backslashes turned into slashes; it does
                // not pass through CreatePathForWebservice.
                string folderPath = path.Replace("\\", "/");
                // If the path does not resolve, item is null and the NullReferenceException is
                // caught below, leaving size 0 and doccount 0 and returning 25001.
                Item item = fileMgrService.resolvePath(folderPath, null);
                long[] nFolderIds           = new long[]{item.id}; //Current selection only

                GarsaVik.Webservices.Search.SearchExpression    nSearchExpr;
                nSearchExpr                 = new GarsaVik.Webservices.Search.SearchExpression();
                nSearchExpr.leftOperand     = "NAME";
                nSearchExpr.@operator       = "EQUAL";
                nSearchExpr.rightOperand    = "*.*"; //Match all files

                GarsaVik.Webservices.Search.NamedValue[] nSearchOptions;
                nSearchOptions      = new GarsaVik.Webservices.Search.NamedValue[2];
                nSearchOptions[0]   = new GarsaVik.Webservices.Search.NamedValue();
                nSearchOptions[0].name  = "OPT.MULTILEVEL_FOLDER_RESTRICTION";
                nSearchOptions[0].value = "TRUE";

                nSearchOptions[1]       = new GarsaVik.Webservices.Search.NamedValue();
                nSearchOptions[1].name  = "OPT.FOLDER_RESTRICTION";
                nSearchOptions[1].value = nFolderIds;
                GarsaVik.Webservices.Search.NamedValue[] nRes = searchMgrService.search(nSearchExpr, nSearchOptions, nRequestedAttributesRaw);

                for (int i=0; i<nRes.Length; i++)
                {
                    // retrieve value according to the name
                    if(nRes[i].name.Equals("SEARCH_RESULTS"))
                    {
                        GarsaVik.Webservices.Search.Item[] results
                            = (GarsaVik.Webservices.Search.Item[])nRes[i].value;

                        // extract search results
                        if(results != null) 
                        {
                            // Loop through each item and sum up its size
                            for(int j=0; j<results.Length; j++) 
                            {
                                GarsaVik.Webservices.Search.NamedValue[] nameValueAttribute = results[j].requestedAttributes;
                                foreach (GarsaVik.Webservices.Search.NamedValue attribute in nameValueAttribute)
                                {
                                    // Sizes are summed in bytes and turned into KB once, at the
                                    // end: 1500 and 900 bytes give 2400/1024 KB.
                                    size_long = size_long + System.Convert.ToInt64(attribute.value);
                                }
                            }
                            // doccount is set only after every item of a result array is summed,
                            // and each SEARCH_RESULTS entry overwrites it.
                            doccount = results.Length;
                        }
                    }
                }
            }
			catch(SoapException e)
			{
				e.ToString();
				return ErrorCode.WSF_FAILURE;
			}
			catch(Exception exp)
			{
				exp.ToString();
				return ErrorCode.WSF_FAILURE;
			}
			finally
			{
				// The finally block hands back whatever was summed, even after an exception, which
				// returns 25001 so the caller can tell a partial total from a full one.
				size = size_long / 1024f;
			}
			return ErrorCode.WSF_SUCCESS;
		}
		//--------------------------------------------------------------------
		//** End of Local Method Section ***********************************************
		//--------------------------------------------------------------------

		//--------------------------------------------------------------------
		// Private section	
		//--------------------------------------------------------------------

		/// <summary>
		/// Logs the exception and rethrows it as a framework exception
		/// </summary>
		/// <param name="exp">The caught exception</param>
		/// 
		private static void CatchException(SessionCtx ctx, Exception exp, string logfilePath, ref string log, string opr)
		{
			// The wait form is closed first so it does not stay open once the exception leaves the
			// operation.
			if((ctx != null) && (ctx.WINDOW != null))
				((CTalvato)ctx.WINDOW).CloseUserForm();

			// The type test is exact, so a subclass of SoapException or WSFrameworkException falls
			// to the general branch and becomes 25510 with its message. Every branch ends in a
			// throw, so a caller never resumes after this call. On those paths the log written
			// here is the one that reaches the file, and the caller's SAFE_EXIT write is skipped.
			if(exp.GetType() == typeof(System.Web.Services.Protocols.SoapException))
			{
				GarsaVik.Webservices.FdkException fdkException = WSFdkExceptionMgr.GetFdkException((SoapException)exp);
				if(log != null)
				{
					log += "\r\nCatchException:"+opr+" FDK Error code=" + fdkException.errorCode;
					WSFrameworkLogger.Write(logfilePath, log);
				}

				WSFdkExceptionMgr.TranslateExceptionToAction((SoapException)exp);

				object errCode = null;

				// When the fault carries entries, only the first entry's detailed code is mapped;
				// otherwise the top-level detailed code is. A code with no mapping becomes 25510,
				// carrying the raw detailed code as its message.
				if(fdkException.exceptionEntries != null)
					errCode = FdkErrorCodes.GetValue(fdkException.exceptionEntries[0].detailedErrorCode);
				else
					errCode = FdkErrorCodes.GetValue(fdkException.detailedErrorCode);

				if(errCode != null)
				{
					throw new WSFrameworkException((int)errCode, "");
				}
				else
				{
					//generic error
					throw new WSFrameworkException(FdkErrorCodes.ORACLE_FDK_UNEXPECTED_ERROR, fdkException.detailedErrorCode);
				}
			}
			else if(exp.GetType() == typeof(TalveRa.WSException.WSFrameworkException))
			{
				if(log != null)
				{
					log += "\r\nCatchException:"+opr+" Framework Error Code =" + ((WSFrameworkException)exp).GetErrorCode()
					+ " Message=" + ((WSFrameworkException)exp).GetExceptionDetail();

					WSFrameworkLogger.Write(logfilePath, log);
				}

				throw exp;
			}
			else
			{
				if(log != null)
				{
					log += "\r\nCatchException:"+opr+" General Exception Error Message=" + exp.Message;
					WSFrameworkLogger.Write(logfilePath, log);
				}
				//General exceptions
				throw new WSFrameworkException(FdkErrorCodes.ORACLE_FDK_UNEXPECTED_ERROR, exp.Message);
			}
		}
	}//of class
}//of namespace
