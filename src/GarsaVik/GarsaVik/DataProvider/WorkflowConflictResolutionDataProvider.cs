/*
 * Builds the workflow configuration needed to settle a workflow conflict, shows it in the conflict
 * window and hands the edited definition back. GetUserOption creates the window on the session
 * context if none exists and runs initialize with the conflict passed in val. initialize stores
 * the WorkflowDataObject built from the conflict's object id under WORKFLOW. After the window
 * returns, ctx.WINDOW is cleared, and unless the user cancelled, val is replaced with a Param
 * carrying getWorkflowDef.
 */
using System;

using TalveRa.DataStructures;

using CATTR = TalveRa.Define.Attributes;
using COPTION = TalveRa.Define.Options;
using CFDK = TalveRa.Define.FdkConstants;
using CDATAP = GarsaVik.DataProvider.Define.CDataProvider;

using GarsaVik.Helper;
using GarsaVik.WebserviceWrappers;

using GarsaVik.DataProvider.Data;

using Talvato;

using GarsaVik.Webservices;


namespace GarsaVik.DataProvider
{
    internal sealed class WorkflowConflictResolutionDataProvider : EcmDataProvider
    {
        private static string WORKFLOW = "WORKFLOW";

        public override int initialize(ref CContext cContext, FdkExceptionEntry conflict, SessionCtx ctx)
        {
            object ObjId = null;

            Init();

            // Only the first info entry is checked. The object id is taken only when its name
            // equals EXCEPTION_INFO_OBJECT_ID, and otherwise (or with no entry) null is passed on.
            if ((conflict != null) && (conflict.info != null) && (conflict.info.Length > 0) && (conflict.info[0].name.CompareTo(CFDK.EXCEPTION_INFO_OBJECT_ID) == 0))
            {
                ObjId = conflict.info[0].value;
            }

            WorkflowDataObject workflow = WorkflowDataObject.newWorkFlowConfig(ref cContext, ObjId, ctx);

            Add(WORKFLOW, workflow);

            return (int)DataProvider.Define.CDataProvider.PS_OK;
        }

        public WorkflowDataObject getWorkflow()
        {
            return (WorkflowDataObject)this[WORKFLOW];
        }

        /// <summary>
        /// val comes in as the FdkExceptionEntry describing the conflict and, for any result other
        /// than PS_CANCEL, goes out as a Param; on cancel it still holds the conflict.
        /// </summary>
        public static int GetUserOption(ref CContext cContext, ref SessionCtx ctx, ref object val)
        {
            if (ctx.WINDOW == null)
            {
                ctx.WINDOW = new CTalvato(null, (int)ConflictType.CONFLICT_WORKFLOW, ref cContext, ref ctx);
            }

            CommonManagerServiceWrapper wrapper = WSManager.GetCommonManager(ref cContext);

            WorkflowConflictResolutionDataProvider provider = new WorkflowConflictResolutionDataProvider();
            //Load up all required DocProviderData
            provider.initialize(ref cContext, (FdkExceptionEntry) val, ctx);

            WorkflowDataObject hmWork = provider.getWorkflow();

            int result = ((CTalvato)ctx.WINDOW).SetWorkFlowConflictData(ref hmWork);
            
            // Cleared after each dialog, so the next call builds a fresh window.
            ctx.WINDOW = null;
            if (result != (int)CDATAP.PS_CANCEL)
            {
                val = new Param(hmWork.getWorkflowDef(), null);
            }
            return result;
        }
    }
}
