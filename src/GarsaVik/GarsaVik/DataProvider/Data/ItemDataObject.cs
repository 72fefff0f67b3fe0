/*
 * Wraps a web-service item as a data object. The base gets a new empty dictionary plus the given
 * transforms and UI data, while id, name and type are read live from the wrapped item.
 */
using System;
using System.Collections;
using System.Collections.Specialized;

using GarsaVik.Helper;
using GarsaVik.WebserviceWrappers;
using TalveRa.DataStructures;
using TalveRa.Define;

namespace GarsaVik.DataProvider.Data
{
    using Define = TalveRa.Define.Attributes;
    public class ItemDataObject : DataObject 
    {
        protected Webservices.Item m_Item;
        public ItemDataObject(Webservices.Item item, ArrayList transforms, HybridDictionary uiData) 
            : base(new HybridDictionary(), transforms, uiData) { m_Item = item; }

        public long getId() { return m_Item.getId(); }
        public String getName() { return m_Item.getName(); }
        public String getType() { return m_Item.getType(); }

    }
}
