using GarsaVik.DataProvider.Data;

namespace Talvato.SourceFiles
{
	/// <summary>
	/// Attribute types as the dialogs name them. The values are those the data objects return
	/// from getAttributeType (MetadataDataObject.ATTR_*_TYPE).
	/// </summary>
	public abstract class CAttributeData
	{
		public enum SEAB_GVT_CVT_META_TYPES
		{
			/// <summary>
			/// The long number type (8 as the server counts types); no workflow parameter has it.
			/// </summary>
			MEMO     = 8,
			INTEGER  = MetadataDataObject.ATTR_INT_TYPE,
			FLOAT    = MetadataDataObject.ATTR_DECIMAL_TYPE,
			STRING   = MetadataDataObject.ATTR_STRING_TYPE,
			FILENAME = MetadataDataObject.ATTR_PATH_WITH_VALIDATION_TYPE,
			HOURS    = MetadataDataObject.ATTR_TIMEPERIOD_TYPE,
			USER     = MetadataDataObject.ATTR_USER_TYPE,
			BOOLEAN  = MetadataDataObject.ATTR_BOOLEAN_TYPE,
			DATE     = MetadataDataObject.ATTR_DATE_TYPE
		}
	}
}
