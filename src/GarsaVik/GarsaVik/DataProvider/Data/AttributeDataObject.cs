/*
 * Holds one attribute's definition and its derived UI state as key/value entries in a DataObject,
 * and turns them into web-service NamedValue specs. The static factories take an attribute Item,
 * the per-class override Items and an optional map of current values. They resolve these into
 * effective settable, default, prompt and required flags, plus read-only, inherited and enumerated
 * flags and a starting value. newAttribute builds a blank definition under a negative temporary
 * key instead. Every write goes through the overridden Add, which trims strings, turns blanks into
 * null and converts values and defaults to the stored attribute type. getAttributeDef,
 * getModifyDef and getOverrideDef then read those entries back to build create, modify and
 * override requests.
 */
namespace GarsaVik.DataProvider.Data
{
    using System;
    using System.Collections;
    using System.Collections.Specialized;
    using GarsaVik.Webservices;
    using TalveRa.Define;
    using TalveRa;

    /// <summary>
    /// AttributeDataObject contains the data for an attribute instance of a category instance.
    /// </summary>
    public class AttributeDataObject : DataObject
    {
        /// <summary>
        /// Key under which the factories store the attribute's own id, and newAttribute its
        /// temporary negative key.
        /// </summary>
        public static String UNIQUE_KEY = Attributes.UNIQUE_KEY;
        /// <summary>
        /// The keys from here down to ATTRIBUTE_EFFECTIVE_REQUIRED name derived UI entries; the
        /// factories store them in the uiData dictionary, not in the attribute's own map.
        /// </summary>
        public static String ATTRIBUTE_VALUE = "ATTRIBUTE_VALUE";
        public static String ATTRIBUTE_EXISTING = "ATTRIBUTE_EXISTING"; // actual attribute instance or declared, override or simple form
        public static String ATTRIBUTE_READONLY = "ATTRIBUTE_READONLY"; // can't set or update
        public static String ATTRIBUTE_IS_INHERITED = "ATTRIBUTE_IS_INHERITED";
        public static String ATTRIBUTE_IS_ENUMERATED = "ATTRIBUTE_IS_ENUMERATED";
        public static String ATTRIBUTE_CAN_CONFIGURE = "ATTRIBUTE_CAN_CONFIGURE";
        public static String ATTRIBUTE_ENUM_SELECTITEMS = "ATTRIBUTE_ENUM_SELECTITEMS";
        public static String ATTRIBUTE_EFFECTIVE_DEFAULT = "ATTRIBUTE_EFFECTIVE_DEFAULT";
        public static String ATTRIBUTE_EFFECTIVE_SETTABLE = "ATTRIBUTE_EFFECTIVE_SETTABLE";
        public static String ATTRIBUTE_EFFECTIVE_PROMPT = "ATTRIBUTE_EFFECTIVE_PROMPT";
        public static String ATTRIBUTE_EFFECTIVE_REQUIRED = "ATTRIBUTE_EFFECTIVE_REQUIRED";

        /// <summary>
        /// These keys reuse the Attributes names, so they address the entries of the attribute
        /// Item's own map, which the factories pass in as the data dictionary.
        /// </summary>
        public static String ID = Attributes.ID;
        public static String DISPLAY_NAME = Attributes.DISPLAY_NAME;
        public static String ATTRIBUTE_NAME = Attributes.ATTRIBUTE_NAME;
        public static String ATTRIBUTE_TYPE = Attributes.ATTRIBUTE_TYPE;
        public static String ATTRIBUTE_DEFAULT = Attributes.ATTRIBUTE_DEFAULT;
        public static String ATTRIBUTE_ENUMERATION = Attributes.ATTRIBUTE_ENUMERATION;
        public static String ATTRIBUTE_REQUIRED = Attributes.ATTRIBUTE_REQUIRED;
        public static String ATTRIBUTE_SETTABLE = Attributes.ATTRIBUTE_SETTABLE;
        public static String ATTRIBUTE_UPDATEABLE = Attributes.ATTRIBUTE_UPDATEABLE;
        public static String ATTRIBUTE_PROMPTED = Attributes.ATTRIBUTE_PROMPTED;
        public static String ATTRIBUTE_HIDDEN = Attributes.ATTRIBUTE_HIDDEN;
        public static String ATTRIBUTE_OVERRIDEABLE = Attributes.ATTRIBUTE_OVERRIDEABLE;

        /// <summary>
        /// Composite key of the class the attribute is declared on; getAttributeDataObject compares
        /// it with the requested class id to decide whether the attribute is inherited.
        /// </summary>
        protected static String ATTRIBUTE_CLASS_OBJECT_ID = Attributes.ATTRIBUTE_CLASS_OBJECT + FdkConstants.SEPARATOR + Attributes.ID;

        /// <summary>
        /// Attribute fields to request when reading an attribute definition; it includes the
        /// composite class-object id key that getAttributeDataObject later reads.
        /// </summary>
        public static AttributeRequest[] ATTRIBUTE_DETAILS_REQ = new AttributeRequest[] 
        {
            new AttributeRequest(Attributes.DISPLAY_NAME),
            new AttributeRequest(Attributes.ATTRIBUTE_NAME),
            new AttributeRequest(Attributes.ATTRIBUTE_TYPE),
            new AttributeRequest(Attributes.ATTRIBUTE_REQUIRED),
            new AttributeRequest(Attributes.ATTRIBUTE_SETTABLE),
            new AttributeRequest(Attributes.ATTRIBUTE_UPDATEABLE),
            new AttributeRequest(Attributes.ATTRIBUTE_HIDDEN),
            new AttributeRequest(Attributes.ATTRIBUTE_PROMPTED),
            new AttributeRequest(Attributes.ATTRIBUTE_OVERRIDEABLE),
            new AttributeRequest(Attributes.ATTRIBUTE_DEFAULT),
            new AttributeRequest(Attributes.ATTRIBUTE_ENUMERATION),
            new AttributeRequest(ATTRIBUTE_CLASS_OBJECT_ID)
        };

        /// <summary>
        /// Composite keys for the attribute id and the category class id of an override entry;
        /// getAttributeOverride matches entries on both.
        /// </summary>
        public static String ATTRIBUTE_OVERRIDE_ATTRIBUTE_ID = Attributes.ATTRIBUTE_OVERRIDE_ATTRIBUTE + FdkConstants.SEPARATOR + Attributes.ID;
        public static String ATTRIBUTE_OVERRIDE_CLASS_ID = Attributes.ATTRIBUTE_OVERRIDE_CATEGORY_CLASS + FdkConstants.SEPARATOR + Attributes.ID;
        
        /// <summary>
        /// Fields to request when reading override Items; the override keys here are the ones
        /// getAttributeDataObject checks with option.Contains.
        /// </summary>
        public static AttributeRequest[] ATTRIBUTE_OVERRIDE_REQ = new AttributeRequest[] 
        {
            new AttributeRequest(Attributes.ATTRIBUTE_OVERRIDE_DEFAULT),
            new AttributeRequest(Attributes.ATTRIBUTE_OVERRIDE_DEFAULT_SET),
            new AttributeRequest(Attributes.ATTRIBUTE_OVERRIDE_PROMPT),
            new AttributeRequest(Attributes.ATTRIBUTE_OVERRIDE_SETTABLE),
            new AttributeRequest(Attributes.ATTRIBUTE_OVERRIDE_REQUIRED),
            new AttributeRequest(ATTRIBUTE_OVERRIDE_CLASS_ID),
            new AttributeRequest(ATTRIBUTE_OVERRIDE_ATTRIBUTE_ID)
        };

        /// <summary>
        /// Class id given at construction; newAttribute passes 0.
        /// </summary>
        private long m_ClassId;

        /// <summary>
        /// Counts down from -1, so newAttribute hands out -1, then -2, -3 and so on as temporary
        /// keys.
        /// </summary>
        private static long s_UniqueKeyGenerator = -1;

        public AttributeDataObject(long classId, HybridDictionary data, HybridDictionary uiData)
            : base(data, null, uiData)
        {
            // The class the attribute was read for; getOverrideDef is given its target class.
            m_ClassId = classId;

            // translate attribute enumeration from array of item to array of id.
            Object tempEnumeration;
            // The read goes through the base get and the write through the overridden Add, which
            // converts only value and default keys, so an enumeration passes through as stored;
            // getAttributeDataObject has already replaced an Item[] enumeration with a long[] of
            // ids in uiData.
            tempEnumeration = getAttributeEnumeration();
            if (tempEnumeration != null)
            {
                setAttributeEnumeration(tempEnumeration);
            }
        }

        /// <summary>
        /// Clears all internal values and defaults.
        /// </summary>
        public void reset()
        {
            // The enumeration is read after the base Clear and, when non-null, written back
            // through Add in the same way as in the constructor.
            Clear();
            Object tempEnumeration;
            tempEnumeration = getAttributeEnumeration();
            if (tempEnumeration != null)
            {
                setAttributeEnumeration(tempEnumeration);
            }
        }

        /// <summary>
        /// Adds or overwrites the value associated with the key to the table.
        /// </summary>
        /// <param name="key">The key of the element to be added. Must not be null.</param>
        /// <param name="value">The value of the element to be added.</param>

        public override void Add(Object key, Object value)
        {
            // Only an exact String is trimmed; "  42 " becomes "42". A value that is all spaces
            // trims to "", and the next check stores null in its place.
            if (value != null && value.GetType() == typeof(String))
                value = ((String)value).Trim();
            if (value != null && value.Equals(""))
                value = null;
            // A null value skips conversion and is stored as null. A null key throws on key.Equals
            // only when the value is non-null.
            if (value != null)
            {
                // Only the value, the default and the effective default are converted, using the
                // type stored at the moment of the call, so an entry added before the type changes
                // keeps its earlier form.
                if (key.Equals(ATTRIBUTE_VALUE) || key.Equals(ATTRIBUTE_DEFAULT) || key.Equals(ATTRIBUTE_EFFECTIVE_DEFAULT))
                {
                    // Example: with an integer type, "42" becomes the Int32 42. Text that does not
                    // parse, such as "abc", makes Convert throw a FormatException and nothing is
                    // stored. String, date and user types are stored unchanged.
                    if (getAttributeType() == FdkConstants.ATTRIBUTE_TYPE_INTEGER)
                        value = (System.Convert.ToInt32(value.ToString()));
                    if (getAttributeType() == FdkConstants.ATTRIBUTE_TYPE_LONG)
                        value = (System.Convert.ToInt64(value.ToString()));
                    if (getAttributeType() == FdkConstants.ATTRIBUTE_TYPE_FLOAT)
                        value = (System.Convert.ToDouble(value.ToString()));
                    if (getAttributeType() == FdkConstants.ATTRIBUTE_TYPE_BOOLEAN)
                        value = (System.Convert.ToBoolean(value.ToString()));
                }
            }

            // Every setter below and both constructors' follow-up writes reach the base table
            // through this point.
            base.Add(key, value);
        }

        /// <summary>
        /// Converts the AttributeDataObject to a Webservices.NamedValue compatible definition.
        /// </summary>
        /// <returns></returns>
        public NamedValue getAttributeDef()
        {

            // Builds the full definition for a create request; the flag getters read missing
            // entries as false, since Convert.ToBoolean of null is false.
            ArrayList args = new ArrayList();
            args.Add(new NamedValue(Attributes.DISPLAY_NAME, getAttributeDisplayName()));
            args.Add(new NamedValue(Attributes.ATTRIBUTE_TYPE, getAttributeType()));
            args.Add(new NamedValue(Attributes.ATTRIBUTE_REQUIRED, isRequired()));
            args.Add(new NamedValue(Attributes.ATTRIBUTE_SETTABLE, isSettable()));
            args.Add(new NamedValue(Attributes.ATTRIBUTE_UPDATEABLE, isUpdateable()));
            args.Add(new NamedValue(Attributes.ATTRIBUTE_PROMPTED, isPrompted()));
            args.Add(new NamedValue(Attributes.ATTRIBUTE_HIDDEN, isHidden()));
            args.Add(new NamedValue(Attributes.ATTRIBUTE_OVERRIDEABLE, isOverrideable()));

            // The default and the enumeration are left out when null, so a new attribute with
            // neither sends only the type, display name and flags.
            Object defaultValue = getAttributeDefault();
            if (defaultValue != null)
                args.Add(new NamedValue(Attributes.ATTRIBUTE_DEFAULT, defaultValue));

            Object enumeration = getAttributeEnumeration();
            if (enumeration != null)
                args.Add(new NamedValue(Attributes.ATTRIBUTE_ENUMERATION, enumeration));

            // Setup 'attribute_detail'
            NamedValue[] desc = (NamedValue[])args.ToArray(typeof(NamedValue));
            // The entries are wrapped in one NamedValue named ATTRIBUTE_DETAIL.
            return new NamedValue(Attributes.ATTRIBUTE_DETAIL, desc);
        }

        /// <summary>
        /// Converts the AttributeDataObject to a Webservices.NamedValue compatible definition.
        /// </summary>
        /// <returns></returns>
        public NamedValue getModifyDef()
        {
            // Only entries that the base hasChanged reports as changed are sent. Type, settable
            // and updateable are never part of a modify request.
            ArrayList args = new ArrayList();
            if (hasChanged(DISPLAY_NAME))
                args.Add(new NamedValue(Attributes.DISPLAY_NAME, getAttributeDisplayName()));
            if (hasChanged(ATTRIBUTE_PROMPTED))
                args.Add(new NamedValue(Attributes.ATTRIBUTE_PROMPTED, isPrompted()));
            if (hasChanged(ATTRIBUTE_REQUIRED))
                args.Add(new NamedValue(Attributes.ATTRIBUTE_REQUIRED, isRequired()));
            if (hasChanged(ATTRIBUTE_HIDDEN))
                args.Add(new NamedValue(Attributes.ATTRIBUTE_HIDDEN, isHidden()));
            if (hasChanged(ATTRIBUTE_OVERRIDEABLE))
                args.Add(new NamedValue(Attributes.ATTRIBUTE_OVERRIDEABLE, isOverrideable()));
            if (hasChanged(ATTRIBUTE_DEFAULT))
                args.Add(new NamedValue(Attributes.ATTRIBUTE_DEFAULT, getAttributeDefault()));
            if (hasChanged(ATTRIBUTE_ENUMERATION))
                args.Add(new NamedValue(Attributes.ATTRIBUTE_ENUMERATION, getAttributeEnumeration()));
            // Null here means nothing to modify; callers have to handle the null instead of
            // sending an empty detail.
            if (args.Count == 0)
                return null;

            // Setup 'attribute_detail'
            NamedValue[] desc = (NamedValue[])args.ToArray(typeof(NamedValue));
            return new NamedValue(Attributes.ATTRIBUTE_DETAIL, desc);
        }

        /// <summary>
        /// Gets the override specification as a Webservices.NamedValue
        /// </summary>
        /// <param name="classId">The override target category class.</param>
        /// <returns></returns>
        public NamedValue getOverrideDef(long classId)
        {
            // convert attribute overrides into NamedValue override spec
            ArrayList args = new ArrayList();

            // override default
            Object effectiveDefaultValue = getAttributeEffectiveDefault();
            // The effective default counts as an override whenever it differs from the declared
            // default. Example: declared 5, effective 5 gives no entry; declared 5, effective null
            // sends a null default with DEFAULT_SET true, so the cleared value is sent explicitly.
            Object currentDefaultValue = getAttributeDefault();
            if ((effectiveDefaultValue == null && currentDefaultValue != null) ||
                (effectiveDefaultValue != null && !effectiveDefaultValue.Equals(currentDefaultValue)))
            {

                // The value and its set-flag always go together; getAttributeDataObject only
                // honours an override default when DEFAULT_SET is true.
                args.Add(new NamedValue(Attributes.ATTRIBUTE_OVERRIDE_DEFAULT, effectiveDefaultValue));
                args.Add(new NamedValue(Attributes.ATTRIBUTE_OVERRIDE_DEFAULT_SET, true));
            }

            // override prompted
            if (isEffectivePrompt() != isPrompted())
                args.Add(new NamedValue(Attributes.ATTRIBUTE_OVERRIDE_PROMPT, isEffectivePrompt()));

            // override required
            if (isEffectiveRequired() != isRequired())
                args.Add(new NamedValue(Attributes.ATTRIBUTE_OVERRIDE_REQUIRED, isEffectiveRequired()));

            // override settable
            if (isEffectiveSettable() != (isSettable() || isUpdateable()))
                args.Add(new NamedValue(Attributes.ATTRIBUTE_OVERRIDE_SETTABLE, isEffectiveSettable()));

            // setup 'override' spec 
            if (args.Count == 0)
                return null;
            // The class and attribute ids are appended only after the empty check, so they never
            // make an otherwise empty spec count as an override. The target class is the one
            // the caller passes.
            args.Add(new NamedValue(Attributes.ATTRIBUTE_OVERRIDE_CATEGORY_CLASS, classId));
            // getId unboxes ID as a long, so an attribute without a long id fails here instead of
            // sending an override for the wrong attribute.
            args.Add(new NamedValue(Attributes.ATTRIBUTE_OVERRIDE_ATTRIBUTE, getId()));
            NamedValue[] overrideSpec = (NamedValue[])args.ToArray(typeof(NamedValue));

            // setup 'attribute_override'
            return new NamedValue(Attributes.ATTRIBUTE_OVERRIDE, overrideSpec);
        }

        /// <summary>
        /// Returns the id of this attribute.
        /// </summary>
        /// <returns></returns>
        public long getId()
        {
            // An unboxing cast: a missing ID throws a NullReferenceException, and an ID stored as
            // another numeric type, such as an int, throws an InvalidCastException.
            return (long)get(ID);
        }
        /// <summary>
        /// Stores a boxed long, the form getId expects.
        /// </summary>
        public void setId(long id)
        {
            Add(ID, id);
        }

        /// <summary>
        /// Returned as stored: the attribute Item's id from the factories, or the negative key from
        /// newAttribute.
        /// </summary>
        public Object getUniqueKey()
        {
            return get(UNIQUE_KEY);
        }
        public void setUniqueKey(Object key)
        {
            Add(UNIQUE_KEY, key);
        }

        /// <summary>
        /// Factory-built objects start with the valuesMap entry, or the effective default when no
        /// map was given.
        /// </summary>
        public Object getAttributeValue()
        {
            return get(ATTRIBUTE_VALUE);
        }
        /// <summary>
        /// Routed through Add, so the value is trimmed and converted to the stored attribute type.
        /// </summary>
        public void setAttributeValue(Object value)
        {
            Add(ATTRIBUTE_VALUE, value);
        }

        /// <summary>
        /// True for objects built from a definition Item, false for newAttribute objects; like
        /// every flag getter here, a missing entry reads as false.
        /// </summary>
        public bool isExisting()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_EXISTING));
        }
        public void setExisting(bool isExisting)
        {
            Add(ATTRIBUTE_EXISTING, isExisting);
        }

        /// <summary>
        /// getAttributeDataObject sets this from the caller's flag, the settable and updateable
        /// flags and the effective settable flag.
        /// </summary>
        public bool isReadOnly()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_READONLY));
        }
        public void setReadOnly(bool isReadOnly)
        {
            Add(ATTRIBUTE_READONLY, isReadOnly);
        }

        /// <summary>
        /// The factories set this to true whenever the definition has any enumeration, whether or
        /// not it was an Item array.
        /// </summary>
        public bool isEnumerated()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_IS_ENUMERATED));
        }
        public void setEnumerated(bool isEnum)
        {
            Add(ATTRIBUTE_IS_ENUMERATED, isEnum);
        }

        /// <summary>
        /// Set from the canConfigure argument of getAttribute; getAttributeValue always passes
        /// false, and newAttribute stores true.
        /// </summary>
        public bool isCanConfigure()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_CAN_CONFIGURE));
        }
        public void setCanConfigure(bool canConfigure)
        {
            Add(ATTRIBUTE_CAN_CONFIGURE, canConfigure);
        }

        /// <summary>
        /// Cast to String, so a non-string entry throws instead of being converted.
        /// </summary>
        public String getAttributeName()
        {
            return (String)get(ATTRIBUTE_NAME);
        }
        public void setAttributeName(String name)
        {
            Add(ATTRIBUTE_NAME, name);
        }

        /// <summary>
        /// newAttribute starts it as an empty string; the string is stored directly in the data
        /// dictionary, not through Add.
        /// </summary>
        public String getAttributeDisplayName()
        {
            return (String)get(DISPLAY_NAME);
        }
        public void setAttributeDisplayName(String displayName)
        {
            Add(DISPLAY_NAME, displayName);
        }

        /// <summary>
        /// For factory-built objects an Item default is stored as the Item's id, with its name kept
        /// under ITEM_NAME.
        /// </summary>
        public Object getAttributeDefault()
        {
            return get(ATTRIBUTE_DEFAULT);
        }
        /// <summary>
        /// Routed through Add, so the default is converted to the stored attribute type.
        /// </summary>
        public void setAttributeDefault(Object defaultValue)
        {
            Add(ATTRIBUTE_DEFAULT, defaultValue);
        }

        /// <summary>
        /// A missing type reads as 0, which Add then compares against the type constants.
        /// </summary>
        public int getAttributeType()
        {
            return System.Convert.ToInt32(get(ATTRIBUTE_TYPE));
        }
        /// <summary>
        /// Changing the type does not convert values already stored.
        /// </summary>
        public void setAttributeType(int type)
        {
            Add(ATTRIBUTE_TYPE, type);
        }

        /// <summary>
        /// For factory-built objects this is a long[] of ids when the definition held Items,
        /// otherwise the definition's own value.
        /// </summary>
        public Object getAttributeEnumeration()
        {
            return get(ATTRIBUTE_ENUMERATION);
        }
        public void setAttributeEnumeration(Object enumeration)
        {
            Add(ATTRIBUTE_ENUMERATION, enumeration);
        }

        /// <summary>
        /// The declared flag; getOverrideDef compares it against isEffectiveRequired.
        /// </summary>
        public bool isRequired()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_REQUIRED));
        }
        public void setRequired(bool required)
        {
            Add(ATTRIBUTE_REQUIRED, required);
        }

        /// <summary>
        /// Declared settable flag; getOverrideDef and the factories combine it with updateable
        /// rather than using it alone.
        /// </summary>
        public bool isSettable()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_SETTABLE));
        }
        public void setSettable(bool settable)
        {
            Add(ATTRIBUTE_SETTABLE, settable);
        }

        /// <summary>
        /// With a valuesMap, getAttributeDataObject marks the attribute read-only when this flag is
        /// false.
        /// </summary>
        public bool isUpdateable()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_UPDATEABLE));
        }
        public void setUpdateable(bool updateable)
        {
            Add(ATTRIBUTE_UPDATEABLE, updateable);
        }

        /// <summary>
        /// The declared prompt flag; getOverrideDef compares it against isEffectivePrompt.
        /// </summary>
        public bool isPrompted()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_PROMPTED));
        }
        public void setPrompted(bool prompted)
        {
            Add(ATTRIBUTE_PROMPTED, prompted);
        }

        /// <summary>
        /// Sent in full definitions and in modify requests when changed; no other method here reads
        /// it.
        /// </summary>
        public bool isHidden()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_HIDDEN));
        }
        public void setHidden(bool hidden)
        {
            Add(ATTRIBUTE_HIDDEN, hidden);
        }

        /// <summary>
        /// When false, getAttributeDataObject ignores the settable, prompt and required overrides
        /// and uses the declared flags.
        /// </summary>
        public bool isOverrideable()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_OVERRIDEABLE));
        }
        public void setOverrideable(bool overrideable)
        {
            Add(ATTRIBUTE_OVERRIDEABLE, overrideable);
        }

        /// <summary>
        /// True when the class that declares the attribute differs from the class it was read for.
        /// </summary>
        public bool isInherited()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_IS_INHERITED));
        }
        public void setInherited(bool inherited)
        {
            Add(ATTRIBUTE_IS_INHERITED, inherited);
        }

        /// <summary>
        /// The declared default, or the override default when that override's DEFAULT_SET was true.
        /// </summary>
        public Object getAttributeEffectiveDefault()
        {
            return get(ATTRIBUTE_EFFECTIVE_DEFAULT);
        }
        /// <summary>
        /// Routed through Add, so the value is converted like the declared default.
        /// </summary>
        public void setAttributeEffectiveDefault(Object defaultValue)
        {
            Add(ATTRIBUTE_EFFECTIVE_DEFAULT, defaultValue);
        }

        /// <summary>
        /// Resolved by getAttributeDataObject from the settable override, otherwise from settable
        /// or updateable.
        /// </summary>
        public bool isEffectiveSettable()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_EFFECTIVE_SETTABLE));
        }
        public void setEffectiveSettable(bool settable)
        {
            Add(ATTRIBUTE_EFFECTIVE_SETTABLE, settable);
        }

        /// <summary>
        /// Resolved from the prompt override when the attribute is overrideable, otherwise from the
        /// declared prompt flag.
        /// </summary>
        public bool isEffectivePrompt()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_EFFECTIVE_PROMPT));
        }
        public void setEffectivePrompt(bool prompted)
        {
            Add(ATTRIBUTE_EFFECTIVE_PROMPT, prompted);
        }

        /// <summary>
        /// Resolved from the required override when the attribute is overrideable, otherwise from
        /// the declared required flag.
        /// </summary>
        public bool isEffectiveRequired()
        {
            return System.Convert.ToBoolean(get(ATTRIBUTE_EFFECTIVE_REQUIRED));
        }
        public void setEffectiveRequired(bool required)
        {
            Add(ATTRIBUTE_EFFECTIVE_REQUIRED, required);
        }

        /// <summary>
        /// The same ITEM_NAME key that getAttributeDataObject fills with the name of an Item
        /// default.
        /// </summary>
        public void setUserName(String strUserName)
        {
            Add("ITEM_NAME", strUserName);
        }
        /// <summary>
        /// Null unless set here or by getAttributeDataObject for an Item-valued default.
        /// </summary>
        public Object getUserName()
        {
            return get("ITEM_NAME");
        }

        //************************************
        // *** static methods from here ******
        //************************************
        /// <summary>
        /// Gets an AttributeDataObject that represents the attribute for a
        /// given category class.
        /// </summary>
        /// <param name="classId">the category class id</param>
        /// <param name="attr">the attribute your interested in</param>
        /// <param name="overrides">the available attribute overrides</param>
        /// <param name="valuesMap">name value map of attribute values if any</param>
        /// <param name="readOnly">can the value be changed</param>
        /// <returns></returns>
        public static AttributeDataObject getAttributeValue(long classId, Item attr, Item[] overrides,
                                                            HybridDictionary valuesMap, bool readOnly)
        {
           // Passes canConfigure as false, so objects built with values are never configurable.
           return getAttributeDataObject(classId, attr, overrides, valuesMap, readOnly, false);
        }

        /// <summary>
        /// Gets an AttributeDataObject that represents the attribute for a
        /// given category class.
        /// </summary>
        /// <param name="classId">the category class id</param>
        /// <param name="attr">the attribute your interested in</param>
        /// <param name="overrides">the available attribute overrides</param>
        ///
        public static AttributeDataObject getAttribute(long classId, Item attr, Item[] overrides, bool canConfigure)
        {
            // Passes no valuesMap, so read-only depends on settable and the effective settable
            // flag, and the value starts as the effective default.
            return getAttributeDataObject(classId, attr, overrides, null, false, canConfigure);
        }

        /// <summary>
        /// Gets a new AttributeDataObject that reflects the default definitions of
        /// an Attribute object.
        /// </summary>
        /// <returns></returns>
        public static AttributeDataObject newAttribute()
        {
            // Post-decrement: the first call gets -1 and leaves -2 for the next.
            long key = s_UniqueKeyGenerator--;
            HybridDictionary data = new HybridDictionary();

            // The same temporary key is stored as both ID and UNIQUE_KEY.
            data.Add(ID, key);
            // Entries are added to the dictionary directly, so the empty display name is kept as
            // "" rather than turned into null by Add.
            data.Add(DISPLAY_NAME, "");
            data.Add(ATTRIBUTE_NAME, null);
            data.Add(ATTRIBUTE_TYPE, FdkConstants.ATTRIBUTE_TYPE_STRING);
            data.Add(ATTRIBUTE_DEFAULT, null);
            data.Add(ATTRIBUTE_ENUMERATION, null);
            data.Add(ATTRIBUTE_REQUIRED, false);
            data.Add(ATTRIBUTE_SETTABLE, true);
            data.Add(ATTRIBUTE_UPDATEABLE, true);
            data.Add(ATTRIBUTE_PROMPTED, true);
            data.Add(ATTRIBUTE_HIDDEN, false);
            data.Add(ATTRIBUTE_OVERRIDEABLE, true);
            // The effective flags start equal to the declared ones, so getOverrideDef finds no
            // override for a fresh attribute.
            data.Add(ATTRIBUTE_EFFECTIVE_SETTABLE, true);
            data.Add(ATTRIBUTE_EFFECTIVE_DEFAULT, null);
            data.Add(ATTRIBUTE_EFFECTIVE_PROMPT, true);
            data.Add(ATTRIBUTE_EFFECTIVE_REQUIRED, false);
            data.Add(UNIQUE_KEY, key);
            data.Add(ATTRIBUTE_VALUE, null);
            data.Add(ATTRIBUTE_EXISTING, false);
            data.Add(ATTRIBUTE_IS_INHERITED, false);
            data.Add(ATTRIBUTE_IS_ENUMERATED, false);
            data.Add(ATTRIBUTE_READONLY, false);
            data.Add(ATTRIBUTE_CAN_CONFIGURE, true);

            // No uiData is given; the constructor finds a null enumeration and writes nothing
            // more.
            return new AttributeDataObject(0, data, null);
        }

        //************************************
        // *** private methods from here *****
        //************************************
        /// <summary>
        /// Constructs an attribute data object around the given
        /// attribute definition and value.
        /// </summary>
        /// <param name="classId"></param>
        /// <param name="attr"></param>
        /// <param name="overrides"></param>
        /// <param name="valuesMap"></param>
        /// <param name="readOnly"></param>
        /// <param name="canConfigure"></param>
        /// <returns></returns>
        private static AttributeDataObject getAttributeDataObject(long classId, Item attr, Item[] overrides,
                                                            HybridDictionary valuesMap, bool readOnly, bool canConfigure)
        {
            // Derived state is collected in uiData. The definition map itself is passed unchanged
            // as the first dictionary.
            HybridDictionary uiData = new HybridDictionary();

            // setup unique key
            uiData.Add(UNIQUE_KEY, attr.getId());
            // setup existing
            uiData.Add(ATTRIBUTE_EXISTING, true);
            // Every entry below is added to uiData with Add, and each key is added only once.
            uiData.Add(ATTRIBUTE_CAN_CONFIGURE, canConfigure);

            // determine if attribute is inherited
            long attrClassId = (long)attr.attributesMap()[ATTRIBUTE_CLASS_OBJECT_ID];           
            // Example: an attribute declared on class 10 and read for class 12 is inherited; read
            // for class 10 it is not. A missing class-object id throws when the null is unboxed.
            bool isInherited = !(attrClassId == classId);
            uiData.Add(ATTRIBUTE_IS_INHERITED, isInherited);

            // setup enumeration
            Object enumeration = attr.attributesMap()[ATTRIBUTE_ENUMERATION];
            // Any non-null enumeration marks the attribute as enumerated, while only an exact
            // Item[] is converted below.
            uiData.Add(ATTRIBUTE_IS_ENUMERATED, enumeration != null);
            if ((enumeration != null) && (enumeration.GetType() == typeof(Item[])))
            {
                // Example: enumeration Items with ids 3 and 7 become the long[] {3, 7}.
                Item[] items = (Item[])enumeration; long[] ids = new long[items.Length];
                for (int i = 0; i < items.Length; i++)
                    ids[i] = items[i].getId();
                uiData.Add(ATTRIBUTE_ENUMERATION, ids);
            }

            // fixup data types (keep strings in sync)
            int type = (int)attr.attributesMap()[ATTRIBUTE_TYPE];
            // Unknown types are treated as string. The type is written to uiData only in that case;
            // otherwise the definition map's type stands.
            if (type != FdkConstants.ATTRIBUTE_TYPE_STRING && type != FdkConstants.ATTRIBUTE_TYPE_INTEGER &&
                type != FdkConstants.ATTRIBUTE_TYPE_LONG && type != FdkConstants.ATTRIBUTE_TYPE_FLOAT &&
                type != FdkConstants.ATTRIBUTE_TYPE_BOOLEAN && type != FdkConstants.ATTRIBUTE_TYPE_DATE &&
                type != FdkConstants.ATTRIBUTE_TYPE_USER)
            {
                // Storing the string type means Add leaves values of this attribute unconverted.
                type = FdkConstants.ATTRIBUTE_TYPE_STRING;
                uiData.Add(ATTRIBUTE_TYPE, type);
            }

            // quick hack to get at overrides
            HybridDictionary option = getAttributeOverride(overrides, classId, attr.getId());

            /* setup effective overrides */
            Object defaultValue = null;
            Object setFlag = null;
            // These three entries are unboxed, so the definition must hold each as a bool; a
            // missing one throws.
            bool settable = (bool)attr.attributesMap()[ATTRIBUTE_SETTABLE];
            bool updateable = (bool)attr.attributesMap()[ATTRIBUTE_UPDATEABLE];
            bool overrideable = (bool)attr.attributesMap()[ATTRIBUTE_OVERRIDEABLE];

            // effective settable
            setFlag = null;
            // getAttributeOverride returns an empty dictionary when no entry matches, so these
            // Contains checks always fall back to the declared flags in that case.
            if(option.Contains(Attributes.ATTRIBUTE_OVERRIDE_SETTABLE))
                setFlag = option[Attributes.ATTRIBUTE_OVERRIDE_SETTABLE];
            // Example: settable false, updateable true and no override gives effective settable
            // true; overrideable false with an override of false still gives true.
            if (!overrideable || setFlag == null)
                setFlag = settable || updateable;
            uiData.Add(ATTRIBUTE_EFFECTIVE_SETTABLE, setFlag);
            Object effectiveSettable = setFlag;

            // effective default
            defaultValue = attr.attributesMap()[ATTRIBUTE_DEFAULT];
            // An Item default is stored as its id, and its name is kept under ITEM_NAME.
            if ((defaultValue != null) && (defaultValue.GetType() == typeof(Item)))
            {
                uiData.Add("ITEM_NAME", ((Item)defaultValue).name);
                defaultValue = ((Item)defaultValue).getId();
                // Added to uiData only in the Item case; otherwise the definition's own default
                // stands.
                uiData.Add(ATTRIBUTE_DEFAULT, defaultValue);
            }
            Object effectiveDefaultValue = defaultValue;
            setFlag = null;
            // Unlike the three flags, this step does not consult overrideable; only DEFAULT_SET
            // decides.
            if(option.Contains(Attributes.ATTRIBUTE_OVERRIDE_DEFAULT_SET))
                setFlag = option[Attributes.ATTRIBUTE_OVERRIDE_DEFAULT_SET];

            // The set-flag is unboxed as bool. When it is true, the override default is used even
            // if it is null, so a null override default clears the effective default.
            if ((setFlag != null) && (bool)setFlag == true)
            {
                effectiveDefaultValue = option[Attributes.ATTRIBUTE_OVERRIDE_DEFAULT];
                if ((effectiveDefaultValue != null) && (effectiveDefaultValue.GetType() == typeof(Item)))
                {
                    // An Item override replaces any name already stored from an Item declared
                    // default.
                    if (uiData.Contains("ITEM_NAME"))
                        uiData["ITEM_NAME"] = ((Item)effectiveDefaultValue).name;
                    else
                        uiData.Add("ITEM_NAME", ((Item)effectiveDefaultValue).name);
                    effectiveDefaultValue = ((Item)effectiveDefaultValue).getId();
                }
            }
            uiData.Add(ATTRIBUTE_EFFECTIVE_DEFAULT, effectiveDefaultValue);

            // effective prompt
            setFlag = null;
            if(option.Contains(Attributes.ATTRIBUTE_OVERRIDE_PROMPT))
                setFlag = option[Attributes.ATTRIBUTE_OVERRIDE_PROMPT];
            // The declared prompt flag is unboxed here only when it is needed.
            if (!overrideable || setFlag == null)
                setFlag = (bool)attr.attributesMap()[ATTRIBUTE_PROMPTED];
            uiData.Add(ATTRIBUTE_EFFECTIVE_PROMPT, setFlag);

            // effective required
            setFlag = null;
            if (option.Contains(Attributes.ATTRIBUTE_OVERRIDE_REQUIRED))
                setFlag = option[Attributes.ATTRIBUTE_OVERRIDE_REQUIRED];
            // The declared required flag is likewise unboxed only when no override applies.
            if (!overrideable || setFlag == null)
                setFlag = (bool)attr.attributesMap()[ATTRIBUTE_REQUIRED];
            uiData.Add(ATTRIBUTE_EFFECTIVE_REQUIRED, setFlag);

            // setup read only flag
            bool valuesDefined = (valuesMap != null);
            // Examples: no valuesMap and settable false is read-only; a valuesMap with updateable
            // false is read-only; an effective settable of false is read-only in every case, as is
            // a caller's readOnly of true.
            readOnly = readOnly || (!valuesDefined && !settable) || (valuesDefined && !updateable) || !((bool)effectiveSettable);
            uiData.Add(ATTRIBUTE_READONLY, readOnly);

            // setup attribute value
            if (valuesDefined)
            {
                // Values are looked up by the attribute's name, not by its id.
                String name = (String)attr.attributesMap()[Attributes.ATTRIBUTE_NAME];
                Object value = valuesMap[name];
                // An attribute with no entry in valuesMap keeps a null value. Item values are
                // stored as their id, the same as defaults.
                if (value != null && value.GetType() == typeof(Item))
                    value = ((Item)value).getId();
                // A value of null is stored as null; it is not replaced by the default.
                uiData.Add(ATTRIBUTE_VALUE, value);
            }
            else
            {
                // Without values the attribute starts at the effective default, after any
                // override.
                uiData.Add(ATTRIBUTE_VALUE, effectiveDefaultValue);
            }


            // return new attribute
            return new AttributeDataObject(classId, attr.attributesMap(), uiData);
        }


        /// <summary>
        /// Returns the first override entry whose class id and attribute id both match; a null or
        /// empty array gives an empty dictionary.
        /// </summary>
        private static HybridDictionary getAttributeOverride(Item[] overrides, long classId, long attrId)
        {
            for(int i=0; overrides != null && i < overrides.Length; i++)
            {
                HybridDictionary entry = overrides[i].attributesMap();
                Object tempClassId = entry[ATTRIBUTE_OVERRIDE_CLASS_ID];
                Object tempAttrId = entry[ATTRIBUTE_OVERRIDE_ATTRIBUTE_ID];
                // The ids are unboxed as long, so the entries must hold them as boxed longs.
                if(!tempClassId.Equals(null) && ((long)tempClassId) == classId &&
                    !tempAttrId.Equals(null) && ((long)tempAttrId) == attrId)
                {
                    return entry;
                }
            }
            // A new empty dictionary, so callers can test keys with Contains without checking for
            // null.
            return new HybridDictionary();
        }
    }
}
