/*
 * Loads a workflow configuration and turns its parameters into WorkflowAttributeDataObject entries
 * that a user can fill in, then packs their values back as named values. newWorkFlowConfig fetches
 * the configuration either by id through the common manager, or by selection and operation through
 * the workflow manager. It keeps only the parameters that need input and stores them under
 * ATTRIBUTES, using the configuration id as the key and class id. Each parameter carries the
 * workflow item's id, which its own validation passes to the service. getWorkflowDef reads the
 * list back in the same order.
 */
using System;
using System.Collections;
using System.Collections.Specialized;

using GarsaVik.Webservices;
using GarsaVik.WebserviceWrappers;
using GarsaVik.Helper;
using TalveRa;
using FdkConstants = TalveRa.Define.FdkConstants;
using TalveRa.DataStructures;

namespace GarsaVik.DataProvider.Data
{
    using Define = TalveRa.Define.Attributes;
    public class WorkflowDataObject : DataObject
    {
        long m_classID=-1;
        public static String ATTRIBUTES = "ATTRIBUTES";
        /// <summary>
        /// Requests the workflow and every parameter field that canRenderParameter and
        /// WorkflowAttributeDataObject read, so those keys are present in each parameter map.
        /// </summary>
        private static AttributeRequest[] REQ_WF_CONFIG =
            new AttributeRequest[] { new AttributeRequest(Define.WORKFLOW_CONFIGURATION_WORKFLOW),                                   
                                     new AttributeRequest(Define.WORKFLOW_CONFIGURATION_PARAMETERS, new AttributeRequest[] {
				           new AttributeRequest(Define.WORKFLOW_PARAMETER_NAME),new AttributeRequest(Define.WORKFLOW_PARAMETER_DEFAULT_VALUE),
                           new AttributeRequest(Define.WORKFLOW_PARAMETER_REQUIRED),
                           new AttributeRequest(Define.WORKFLOW_PARAMETER_PROMPTED),
                           new AttributeRequest(Define.WORKFLOW_PARAMETER_FINAL),
                           new AttributeRequest(Define.WORKFLOW_PARAMETER_VALIDATOR_NAME),
                           new AttributeRequest(Define.WORKFLOW_PARAMETER_DESCRIPTION)})};

        public WorkflowDataObject(HybridDictionary data, long classID) : base(data, null, null)
        {
            m_classID = classID;
        }
        
        /// <summary>
        /// With an id, that configuration is read directly. Without one, the configuration is
        /// resolved from the selection and the operation. An operation other than upload, delete,
        /// copy or move leaves the operation string empty. With no configuration for them, null is
        /// returned.
        /// </summary>
        public static WorkflowDataObject newWorkFlowConfig(ref CContext cContext, Object workflowConfigId, SessionCtx ctx)
        {
            Item workflowConfig = null;
            ArrayList arraylist = null;
            WorkflowManagerServiceWrapper workFlowManagerWrapper=null;

            if (workflowConfigId != null)
            {
                // workflowConfigId must box a long; unboxing a boxed int with (long) throws
                // InvalidCastException.
                workflowConfig = WSManager.GetCommonManager(ref cContext).getItem((long)workflowConfigId, REQ_WF_CONFIG);
            }
            else
            {   
                workFlowManagerWrapper = WSManager.GetWorkflowManager(ref cContext);
                String strOpr = "";
                switch (ctx.OPERATION)
                { 
                    case "upload":
                        strOpr = FdkConstants.CREATE_DOCUMENT_WORKFLOW_OPERATION;
                        break;

                    case "delete":
                        strOpr = FdkConstants.DELETE_WORKFLOW_OPERATION;
                        break;

                    case "copy":
                        strOpr = FdkConstants.COPY_WORKFLOW_OPERATION;
                        break;

                    case "move":
                        strOpr = FdkConstants.MOVE_WORKFLOW_OPERATION;
                        break;

                }
                // For an operation outside the four cases, an empty operation string is passed on.
                workflowConfig = workFlowManagerWrapper.getWorkflowConfiguration(ctx.SELECTIONID, strOpr, false, REQ_WF_CONFIG);
            }

            if (workflowConfig != null)
            {
                HybridDictionary properties = workflowConfig.attributesMap();                
                Item[] params_array = (Item[])properties[Define.WORKFLOW_CONFIGURATION_PARAMETERS];
                // Each kept parameter takes this workflow item's id, so a missing workflow throws
                // only once a parameter passes the filter.
                Item workflow = (Item)properties[Define.WORKFLOW_CONFIGURATION_WORKFLOW];
                arraylist = new ArrayList();
                // A configuration without parameters yields an empty list rather than null.
                int len = params_array != null ? params_array.Length : 0;
                for (int i = 0; i < len; ++i)
                {
                    if (canRenderParameter(params_array[i].attributesMap()))
                    {
                        arraylist.Add(new WorkflowAttributeDataObject(params_array[i].attributesMap(), workflow.id));
                    }                   
                }

            }
            // UNIQUE_KEY holds the id as a string, while ID keeps it as a long.
            return workflowConfig == null ? null : new WorkflowDataObject(new HybridDictionary{
                { Define.UNIQUE_KEY, workflowConfig.id.ToString() },
                { Define.ID, workflowConfig.id },
                { ATTRIBUTES, arraylist }
            }, workflowConfig.id);
        }
        
        /// <summary>
        /// One name/value pair per kept parameter, in list order; the values are strings, and null
        /// for parameters left unset.
        /// </summary>
        public NamedValue[] getWorkflowDef()
        {
            ArrayList attrs = new ArrayList();
            IEnumerator etor = this.getAttributes().GetEnumerator();
            while (etor.MoveNext())
            {
                WorkflowAttributeDataObject attrObj = (WorkflowAttributeDataObject)etor.Current;
                attrs.Add(new NamedValue(attrObj.getAttributeName(), attrObj.getAttributeValueToString()));            
            }
            return (NamedValue[])attrs.ToArray(typeof(NamedValue));
        }

        public ArrayList getAttributes()
        {
            return (ArrayList)get(ATTRIBUTES);
        }

        public void setAttributes(ArrayList attrs)
        {
            this.Add(ATTRIBUTES, attrs);
        }

        /// <summary>
        /// A parameter is shown if it is prompted, or if it is required and has no default.
        /// Example: required with default "x" and not prompted gives false; required with no
        /// default gives true. A missing flag key makes the bool unboxing throw
        /// NullReferenceException.
        /// </summary>
        private static bool canRenderParameter(HybridDictionary attbsMap)
        {
            bool result = false;
            bool isPrompted=(Boolean)attbsMap[Define.WORKFLOW_PARAMETER_PROMPTED];
            bool isRequired =(Boolean)attbsMap[Define.WORKFLOW_PARAMETER_REQUIRED];
            Object defValue = attbsMap[Define.WORKFLOW_PARAMETER_DEFAULT_VALUE];
            if (isPrompted)
            {
                result = true;
            }
            
            if (isRequired && defValue == null)
            {
                result = true;
            }

            return result;
            
        }

    }
}
