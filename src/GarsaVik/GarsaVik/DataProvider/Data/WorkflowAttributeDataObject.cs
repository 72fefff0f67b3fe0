/*
 * Represents one workflow parameter as a dictionary of parameter attributes plus the id of the
 * workflow it belongs to. The parameter's type is derived from its validator name, and that type
 * decides how both the default and the entered value are converted when read. Values entered
 * through setAttributeValue are stored as strings under a private key and converted back on read.
 * Validation sends the class id, the parameter name and the value text to the workflow manager
 * service, and any exception counts as invalid.
 */
using System;
using System.Collections.Specialized;

using GarsaVik.Webservices;
using GarsaVik.Helper;
using FdkConstants = TalveRa.Define.FdkConstants;
using TalveRa.DataStructures;
using TalveRa;

namespace GarsaVik.DataProvider.Data
{
    using Define = TalveRa.Define.Attributes;
    public class WorkflowAttributeDataObject : DataObject 
    {
        /// <summary>
        /// Workflow id passed to the service on validation; it is -1 only until the constructor
        /// sets it.
        /// </summary>
        long m_classID = -1L;       
        /// <summary>
        /// Key for the entered value, kept apart from the parameter attributes received from the
        /// server.
        /// </summary>
        private static String WORKFLOW_PARAMETER_VALUE ="WORKFLOW_PARAMETER_VALUE";
       
        public WorkflowAttributeDataObject(HybridDictionary data, long classID) : base(data, null, null) 
        {
            m_classID = classID;
        }
        public String getAttributeName() 
        {
            return (String)get(Define.WORKFLOW_PARAMETER_NAME); 
        }
        public Object getAttributeDefault() 
        {
            // Only a present default is converted; a missing default stays null.
            Object defaultValue = get(Define.WORKFLOW_PARAMETER_DEFAULT_VALUE);
            if (defaultValue != null) 
            {
                defaultValue = ConvertValueToAttributeType(getAttributeType(),defaultValue);
            }
            return defaultValue;
        }

        public void setAttributeValue(Object value) 
        {
            // Every value is stored as text: 42 is kept as "42" and read back as the int 42 when
            // the type is ATTR_INT_TYPE. A null value throws NullReferenceException here.
            value = value.ToString();
            // Replaces an existing entry and adds one only when absent, so repeated calls keep a
            // single value under the key.
            if (this.Contains(WORKFLOW_PARAMETER_VALUE))
            {
                this[WORKFLOW_PARAMETER_VALUE] = value;
            }
            else
            {
                this.Add(WORKFLOW_PARAMETER_VALUE, value);
            }            
        }

        /// <summary>
        /// Returns false whenever the service call throws, so a service or connection failure also
        /// reads as an invalid value.
        /// </summary>
        public Boolean validateAttributeValue(ref CContext ctx, Object value)
        {
            Boolean retVal = true;
            try
            {
                WSManager.GetWorkflowManager(ref ctx).validateWorkflowParameterValue(m_classID, getAttributeName(), value.ToString());
            }
            catch (Exception)
            {
                retVal = false;
            }
            return retVal;
        }

        public String getAttributeValueToString() 
        {
            String strVal = null;
            // Returns the stored text as is, or null when no value has been set.
            Object value = get(WORKFLOW_PARAMETER_VALUE);
            if (value != null) 
            {
                strVal = value.ToString();
            }
            return strVal;
        }        

        public Object getAttributeValue()
        {
            Object value = get(WORKFLOW_PARAMETER_VALUE);

            if (value != null)
            {
                value = ConvertValueToAttributeType(getAttributeType(),value);
            }
            return value;
        }        

        /// <summary>
        /// Only decimal, integer and boolean types are converted; every other type returns the
        /// value unchanged. Example: "3.5" with ATTR_DECIMAL_TYPE becomes the double 3.5, while a
        /// text that cannot be parsed makes Convert throw FormatException.
        /// </summary>
        private Object ConvertValueToAttributeType(int iDataType, Object val)
        {           
             Object retVal = val;
            switch (iDataType)
            {
                case MetadataDataObject.ATTR_DECIMAL_TYPE:
                     retVal = Convert.ToDouble(val);
                     break;
                case MetadataDataObject.ATTR_INT_TYPE:
                     retVal = Convert.ToInt32(val);
                     break;
                case MetadataDataObject.ATTR_BOOLEAN_TYPE:
                    retVal = Convert.ToBoolean(val);
                    break;
                case MetadataDataObject.ATTR_DATE_TYPE:                                    
                    break;
                case MetadataDataObject.ATTR_STRING_TYPE:                    
                    break;
                case MetadataDataObject.ATTR_USER_TYPE:                    
                    break;
                case MetadataDataObject.ATTR_FILE_TYPE:                    
                    break;
                case MetadataDataObject.ATTR_FOLDER_TYPE:                    
                    break;
                case MetadataDataObject.ATTR_TIMEPERIOD_TYPE:
                    break;
                case MetadataDataObject.ATTR_PATH_WITH_VALIDATION_TYPE:
                    break;
            }
                
            return retVal;
        }

        public int getAttributeType() 
        {
            // Defaults to the string type when there is no validator name or the name is not
            // recognised. Example: "NumberRangeValidator" gives ATTR_INT_TYPE.
            int type = MetadataDataObject.ATTR_STRING_TYPE;
            String vName = getValidatorsName();
            if (vName != null && vName.Length > 0)
            {
                switch (vName)
                {
                    case "DateValidator":
                        type = MetadataDataObject.ATTR_DATE_TYPE;
                        break;
                    case "DecimalNumberRangeValidator":
                        type = MetadataDataObject.ATTR_DECIMAL_TYPE;
                        break;
                    case "NumberRangeValidator":
                        type = MetadataDataObject.ATTR_INT_TYPE;
                        break;
                    case "PathValidator":
                        type = MetadataDataObject.ATTR_PATH_WITH_VALIDATION_TYPE;
                        break;
                    case "UserValidator":
                        type = MetadataDataObject.ATTR_USER_TYPE;
                        break;
                    case "TimePeriodValidator":
                        type = MetadataDataObject.ATTR_TIMEPERIOD_TYPE;
                        break;
                    case "StringEnumerationValidator":
                        type = MetadataDataObject.ATTR_STRING_TYPE;
                        break;
                    case "BooleanValidator":
                        type = MetadataDataObject.ATTR_BOOLEAN_TYPE;
                        break;
                    default:
                        type = MetadataDataObject.ATTR_STRING_TYPE;
                        break;
                }
            }
            return type;
        }

        /// <summary>
        /// True only when the validator name equals "StringEnumerationValidator" exactly.
        /// </summary>
        private Boolean isEnumerated() 
        {
            Boolean result = false;
            Object vName = getValidatorsName();
            if (vName != null) 
            {
                result = 0 == ("StringEnumerationValidator").CompareTo(vName.ToString());
            }
            return result;
        }

        public bool isRequired() 
        { 
            // Convert.ToBoolean returns false for null, so a missing flag reads as not required;
            // the same holds for prompted.
            return Convert.ToBoolean(get(Define.WORKFLOW_PARAMETER_REQUIRED)); 
        }
        public bool isPrompted() 
        {
            return Convert.ToBoolean(get(Define.WORKFLOW_PARAMETER_PROMPTED)); 
        }

        private String getValidatorsName()
        {
            return (String)get(Define.WORKFLOW_PARAMETER_VALIDATOR_NAME); 
        }
        public String getAttributeDescription()
        {
            return (String)get(Define.WORKFLOW_PARAMETER_DESCRIPTION);
        }
        public long getClassId() 
        {
            return m_classID;
        }
    }
}
