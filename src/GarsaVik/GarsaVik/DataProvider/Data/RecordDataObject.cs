/*
 * Builds record data objects from server items through the common manager wrapper, and turns one
 * back into a record definition. The read paths fetch each record with its custom values and its
 * category, together with the category's metadata attributes and the attribute overrides of the
 * context item. They then build one AttributeDataObject per category attribute. The create paths
 * do the same against a category without record values, and give each record a pseudo id taken
 * from the shared s_PseudoIdGenerator counter. They keep a record only if at least one attribute
 * is effectively required or prompted. getRecordDef packs the writable attributes with the
 * category id for sending back.
 */
using System;
using System.Collections;
using System.Collections.Specialized;


using GarsaVik.Helper;
using GarsaVik.Webservices;
using GarsaVik.WebserviceWrappers;
using Options = TalveRa.Define.Options;
using FdkConstants = TalveRa.Define.FdkConstants;

namespace GarsaVik.DataProvider.Data
{
    using Define = TalveRa.Define.Attributes;
    public class RecordDataObject : MetadataDataObject
    {
        /// <summary>
        /// Category request: the qualified name plus the metadata attributes with their detail
        /// request. It is used both on a category fetched directly and nested under a record's
        /// category.
        /// </summary>
        private static AttributeRequest[] RECORD_CATEGORY_ATTRIBUTES_REQ =
            new AttributeRequest[] { new AttributeRequest(Define.QUALIFIED_NAME),
						     new AttributeRequest(Define.METADATA_ATTRIBUTES, AttributeDataObject.ATTRIBUTE_DETAILS_REQ)};

        /// <summary>
        /// Asks for the record configuration's required categories, each with the same
        /// qualified-name and metadata-attribute request used for a single category.
        /// </summary>
        public static Webservices.AttributeRequest[] RECORD_REQ_CATEGORY_ATTRIBUTES = {
            new Webservices.AttributeRequest(Define.RECORD_CONFIGURATION,
            new Webservices.AttributeRequest[]{
                new Webservices.AttributeRequest(Define.REQUIRED_CATEGORIES, RECORD_CATEGORY_ATTRIBUTES_REQ)
            })
        };

        /// <summary>
        /// Record request: start and end dates, disposition phase, every custom value under
        /// CUSTOM_ALL, and the category with its attributes nested. The read paths rely on all of
        /// these keys being in the returned attributes map.
        /// </summary>
        private static AttributeRequest[] RECORD_ATTRIBUTES_REQ =
          new AttributeRequest[] { new AttributeRequest(Define.START_DATE),
                                   new AttributeRequest(Define.END_DATE),
                                   new AttributeRequest(Define.CURRENT_DISPOSITION_PHASE),
                                   new AttributeRequest(Define.CUSTOM_ALL),
						           new AttributeRequest(Define.RECORD_CATEGORY, RECORD_CATEGORY_ATTRIBUTES_REQ)};

        /// <summary>
        /// One string serves both as the requested attribute path and as the key read back from the
        /// returned map, so the request and the lookup always match.
        /// </summary>
        private static String RECORD_ATTRIBUTE_OVERRIDES = Define.RECORD_CONFIGURATION + FdkConstants.SEPARATOR + Define.ATTRIBUTE_OVERRIDES;
        private static AttributeRequest[] ATTRIBUTE_OVERRIDES_REQ = new AttributeRequest[] { new AttributeRequest(RECORD_ATTRIBUTE_OVERRIDES, AttributeDataObject.ATTRIBUTE_OVERRIDE_REQ) };
        /// <summary>
        /// Public keys for the record's data dictionary; they reuse the attribute names, so a
        /// dictionary key equals the server attribute it came from.
        /// </summary>
        public static String QUALIFIED_NAME = Define.QUALIFIED_NAME;
        public static String START_DATE = Define.START_DATE;
        public static String END_DATE = Define.END_DATE;
        public static String CURRENT_DISPOSITION_PHASE = Define.CURRENT_DISPOSITION_PHASE;

        public RecordDataObject(HybridDictionary data, long classId) : base(data, classId) { }

        /// <summary>
        /// Collects the writable attributes as name/value pairs and nests them with the category
        /// id. Example: attributes A (writable) and B (read-only) give RECORD_DEFINITION =
        /// [RECORD_CATEGORY_ID = class id, RECORD_DEFINITION_ATTRIBUTES = [A]].
        /// </summary>
        public Webservices.NamedValue getRecordDef()
        {
            // ATTRIBUTES is expected to hold an ArrayList of AttributeDataObject; a missing entry
            // makes GetEnumerator throw NullReferenceException.
            ArrayList attrs = (ArrayList)get(ATTRIBUTES);
            ArrayList rec = new ArrayList();

            IEnumerator etor = attrs.GetEnumerator();
            while (etor.MoveNext())
            {
                AttributeDataObject attrObj = (AttributeDataObject)etor.Current;
                String name = attrObj.getAttributeName();
                Object value = attrObj.getAttributeValue();

                // Read-only attributes are left out of the definition sent back.
                if (!attrObj.isReadOnly())
                {
                    rec.Add(new Webservices.NamedValue(name, value));
                }
            }
           // Typed array for the service call; it is empty when every attribute is read-only.
           Webservices.NamedValue[] attrsarray = (Webservices.NamedValue[])rec.ToArray(typeof(Webservices.NamedValue));
            Webservices.NamedValue[] recordDef = {new Webservices.NamedValue(Options.RECORD_CATEGORY_ID, getClassId()),
						   new Webservices.NamedValue(Options.RECORD_DEFINITION_ATTRIBUTES, attrsarray)};

            return new Webservices.NamedValue(Options.RECORD_DEFINITION, recordDef);
        }

        /// <summary>
        /// Convenience overload: attributes are built editable.
        /// </summary>
        public static RecordDataObject getRecord(ref CommonManagerServiceWrapper cm, long contextId, long recId)
        {
            return getRecord(ref cm, contextId, recId, false);
        }

        public static RecordDataObject[] getRecords(ref CommonManagerServiceWrapper cm, long contextId, long[] recId)
        {
            return getRecords(ref cm, contextId, recId, false);
        }

        /// <summary>
        /// Fetches all records in one call, then builds each one the same way getRecord does.
        /// recId[i] is paired with recItems[i] by position, so the ids used as keys rely on the
        /// items coming back in request order and count.
        /// </summary>
        public static RecordDataObject[] getRecords(ref CommonManagerServiceWrapper cm, long contextId, long[] recId, bool readOnly)
        {
            Webservices.Item[] recItems = cm.getItems(recId, RECORD_ATTRIBUTES_REQ);
            RecordDataObject[] recObjs = new RecordDataObject[recItems.Length];

            for (int i = 0; i < recItems.Length; i++)
            {
                Webservices.Item recItem = recItems[i];
                // Custom values are turned into a name-keyed map for the attribute objects to look
                // up.
                HybridDictionary recAttrsMap = ClientUtils.namedValuesToMap((Webservices.NamedValue[])recItem.attributesMap()[Define.CUSTOM_ALL]);

                // A null map is replaced by an empty one, so attributes without a stored value
                // still get built.
                if (recAttrsMap == null)
                {
                    recAttrsMap = new HybridDictionary();
                }

                // The record's category supplies the class id, the display name and the attribute
                // list.
                Webservices.Item categoryItem = (Webservices.Item)recItem.attributesMap()[Define.RECORD_CATEGORY];
                long classId = categoryItem.getId();
                String classname = categoryItem.getName();
                String qname = (String)categoryItem.attributesMap()[Define.QUALIFIED_NAME];

                Webservices.Item[] attrItems = (Webservices.Item[])categoryItem.attributesMap()[Define.METADATA_ATTRIBUTES];
                // Overrides are read from the context item's record configuration under the joined
                // override key.
                Webservices.Item[] attrOverrides = (Webservices.Item[])cm.getItem(contextId, ATTRIBUTE_OVERRIDES_REQ).attributesMap()[RECORD_ATTRIBUTE_OVERRIDES];

                ArrayList attrs = new ArrayList();

                // A category with no metadata attributes leaves the list empty instead of failing.
                for (int j = 0; attrItems != null && j < attrItems.Length; j++)
                {
                    Webservices.Item attrItem = attrItems[j];
                    AttributeDataObject attrObj = AttributeDataObject.getAttributeValue(classId, attrItem, attrOverrides, recAttrsMap, readOnly);
                    attrs.Add(attrObj);
                }

                // UNIQUE_KEY and ID both hold the record id; NAME holds the category's name, not a
                // record name.
                HybridDictionary attributeDictionary = new HybridDictionary();
                attributeDictionary.Add(UNIQUE_KEY, recId[i]);
                attributeDictionary.Add(ID, recId[i]);
                attributeDictionary.Add(NAME, classname);
                attributeDictionary.Add(QUALIFIED_NAME, qname);
                attributeDictionary.Add(ATTRIBUTES, attrs);
                attributeDictionary.Add(START_DATE, recItem.attributesMap()[Define.START_DATE]);
                attributeDictionary.Add(END_DATE, recItem.attributesMap()[Define.END_DATE]);
                attributeDictionary.Add(CURRENT_DISPOSITION_PHASE, recItem.attributesMap()[Define.CURRENT_DISPOSITION_PHASE]);

                recObjs[i] = new RecordDataObject(attributeDictionary, classId);
            }
            return recObjs;
        }


        /// <summary>
        /// Loads one record by id and builds its attribute list from its category, filling values
        /// from the record's custom values.
        /// </summary>
        public static RecordDataObject getRecord(ref CommonManagerServiceWrapper cm, long contextId, long recId, bool readOnly)
        {
            Webservices.Item recItem = cm.getItem(recId, RECORD_ATTRIBUTES_REQ);
            // Same null-to-empty handling as in getRecords, so a record without custom values
            // still gets all category attributes.
            HybridDictionary recAttrsMap = ClientUtils.namedValuesToMap((Webservices.NamedValue[])recItem.attributesMap()[Define.CUSTOM_ALL]);

            if (recAttrsMap == null)
            {
                recAttrsMap = new HybridDictionary();
            }

            Webservices.Item categoryItem = (Webservices.Item)recItem.attributesMap()[Define.RECORD_CATEGORY];
            long classId = categoryItem.getId();
            String classname = categoryItem.getName();
            String qname = (String)categoryItem.attributesMap()[Define.QUALIFIED_NAME];

            Webservices.Item[] attrItems = (Webservices.Item[])categoryItem.attributesMap()[Define.METADATA_ATTRIBUTES];
            Webservices.Item[] attrOverrides = (Webservices.Item[])cm.getItem(contextId, ATTRIBUTE_OVERRIDES_REQ).attributesMap()[RECORD_ATTRIBUTE_OVERRIDES];

            ArrayList attrs = new ArrayList();

            for (int j = 0; attrItems != null && j < attrItems.Length; j++)
            {
                Webservices.Item attrItem = attrItems[j];
                AttributeDataObject attrObj = AttributeDataObject.getAttributeValue(classId, attrItem, attrOverrides, recAttrsMap, readOnly);
                attrs.Add(attrObj);
            }

            // The collection initializer calls Add for each pair, so every key here must be
            // distinct.
            return new RecordDataObject(new HybridDictionary{
                { UNIQUE_KEY, recId },
                { ID, recId },
                { NAME, classname },
                { QUALIFIED_NAME, qname },
                { ATTRIBUTES, attrs },
                { START_DATE, recItem.attributesMap()[Define.START_DATE] },
                { END_DATE, recItem.attributesMap()[Define.END_DATE] },
                { CURRENT_DISPOSITION_PHASE, recItem.attributesMap()[Define.CURRENT_DISPOSITION_PHASE] }
            }, classId);
        }

        /// <summary>
        /// Prepares a not-yet-saved record of a category. It returns null when no attribute is
        /// effectively required or prompted, so the caller gets an object only when there is
        /// something to fill in.
        /// </summary>
        public static RecordDataObject newRecord(ref CommonManagerServiceWrapper cm, long contextId, long classId)
        {
            // Post-decrement: the record takes the counter's current value and the counter drops
            // by one. If the counter holds -1, the record gets -1 and the counter moves to -2.
            long recId = s_PseudoIdGenerator--;

            Webservices.Item classItem = cm.getItem(classId, RECORD_CATEGORY_ATTRIBUTES_REQ);
            String classname = classItem.getName();
            String qname = (String)classItem.attributesMap()[Define.QUALIFIED_NAME];
            Webservices.Item[] attrItems = (Webservices.Item[])classItem.attributesMap()[Define.METADATA_ATTRIBUTES];
            Webservices.Item[] attrOverrides = (Webservices.Item[])cm.getItem(contextId, ATTRIBUTE_OVERRIDES_REQ).attributesMap()[RECORD_ATTRIBUTE_OVERRIDES];

            ArrayList attrs = new ArrayList();

            bool displayAttributePopup = false;
            for (int j = 0; attrItems != null && j < attrItems.Length; j++)
            {
                Webservices.Item attrItem = attrItems[j];
                // No value map and readOnly false, so every attribute starts without a record
                // value and stays editable.
                AttributeDataObject attrObj = AttributeDataObject.getAttributeValue(classId, attrItem, attrOverrides, null, false);
                // One required or prompted attribute is enough to keep the record, but the loop
                // still collects every attribute.
                if (attrObj.isEffectiveRequired() || attrObj.isEffectivePrompt())
                {
                    displayAttributePopup = true;
                }
                attrs.Add(attrObj);
            }

            if (displayAttributePopup)
            {
                // Dates and disposition phase are null because the record does not exist on the
                // server yet.
                return new RecordDataObject(new HybridDictionary{
                    { UNIQUE_KEY, recId },
                    { ID, recId },
                    { NAME, classname },
                    { QUALIFIED_NAME, qname },
                    { ATTRIBUTES, attrs },
                    { START_DATE, null },
                    { END_DATE, null },
                    { CURRENT_DISPOSITION_PHASE, null }
                }, classId);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Fetches all categories in one call, then builds the records from the returned items.
        /// </summary>
        public static RecordDataObject[] newRecords(ref CommonManagerServiceWrapper cm, long contextId, long[] classIds)
        {
            Webservices.Item[] categoryClassesItem = cm.getItems(classIds, RECORD_CATEGORY_ATTRIBUTES_REQ);
            return newRecords(ref cm, contextId, categoryClassesItem);
        }

        /// <summary>
        /// Ids are reserved for every category up front, even ones dropped later, so recId[i] stays
        /// aligned with categoryClassesItem[i]. Example: three categories where only the second
        /// lacks required or prompted attributes give two records, carrying the first and third
        /// ids; the second id is used up.
        /// </summary>
        public static RecordDataObject[] newRecords(ref CommonManagerServiceWrapper cm, long contextId, Webservices.Item[] categoryClassesItem)
        {
            long[] recId = new long[categoryClassesItem.Length];
            for (int i = 0; i < categoryClassesItem.Length; i++)
            {
                recId[i] = s_PseudoIdGenerator--;
            }

            ArrayList returnRecords = new ArrayList();
            // Overrides are fetched once and shared by every category in the batch.
            Webservices.Item[] attrOverrides = (Webservices.Item[])cm.getItem(contextId, ATTRIBUTE_OVERRIDES_REQ).attributesMap()[RECORD_ATTRIBUTE_OVERRIDES];

            for (int i = 0; i < categoryClassesItem.Length; i++)
            {
                String classname = categoryClassesItem[i].getName();
                String qname = (String)categoryClassesItem[i].attributesMap()[Define.QUALIFIED_NAME];

                Webservices.Item[] attrItems = (Webservices.Item[])categoryClassesItem[i].attributesMap()[Define.METADATA_ATTRIBUTES];

                ArrayList attrs = new ArrayList();

                bool displayAttributePopup = false;
                for (int j = 0; attrItems != null && j < attrItems.Length; j++)
                {
                    Webservices.Item attrItem = attrItems[j];
                    // The category item's id field serves as the class id for its attributes.
                    AttributeDataObject attrObj = AttributeDataObject.getAttributeValue(categoryClassesItem[i].id, attrItem, attrOverrides, null, false);
                    if (attrObj.isEffectiveRequired() || attrObj.isEffectivePrompt())
                    {
                        displayAttributePopup = true;
                    }
                    attrs.Add(attrObj);
                }

                if (displayAttributePopup)
                {
                    HybridDictionary attributeDictionary = new HybridDictionary();
                    attributeDictionary.Add(UNIQUE_KEY, recId[i]);
                    attributeDictionary.Add(ID, recId[i]);
                    attributeDictionary.Add(NAME, classname);
                    attributeDictionary.Add(QUALIFIED_NAME, qname);
                    attributeDictionary.Add(ATTRIBUTES, attrs);
                    attributeDictionary.Add(START_DATE, null);
                    attributeDictionary.Add(END_DATE, null);
                    attributeDictionary.Add(CURRENT_DISPOSITION_PHASE, null);
                    returnRecords.Add(new RecordDataObject(attributeDictionary, categoryClassesItem[i].id));
                }
            }
            // The result can be shorter than the input, or empty when no category needs input.
            return (RecordDataObject[])returnRecords.ToArray(typeof(RecordDataObject));
        }
    }
}
