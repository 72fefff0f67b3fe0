/*
 * Serves as the base for providers that load results in initialize and hand them out through
 * IDictionary. The results live in a HybridDictionary that exists only after Init, so subclasses
 * call Init first and then Add values under string keys. Callers read the values back through the
 * indexer, which goes through the virtual get. Clear drops the store instead of emptying it, so
 * afterwards Add is ignored and get returns null until Init runs again.
 */
using System;
using System.Collections;
using System.Collections.Specialized;

using TalveRa.DataStructures;

using GarsaVik.Webservices;

namespace GarsaVik.DataProvider
{

    internal abstract class EcmDataProvider : IDictionary
    {
        /// <summary>
        /// Null until Init runs; isInitialized tells a null store apart from an empty one.
        /// </summary>
        private HybridDictionary m_Data;

        
        public abstract int initialize(ref CContext cContext, FdkExceptionEntry conflict, SessionCtx ctx);

        #region IDictionary Members
        
        /// <summary>
        /// Count, IsSynchronized, SyncRoot, CopyTo, Keys, Values and both enumerators read m_Data
        /// with no null check, so they need Init to have run.
        /// </summary>
        public int Count
        {
            get { return m_Data.Count; }
        }

        public bool IsSynchronized
        {
            get { return m_Data.IsSynchronized; }
        }
        public object SyncRoot
        {
            get { return m_Data.SyncRoot; }
        }

        public void CopyTo(Array oArray, int iArrayIndex)
        {
            m_Data.CopyTo(oArray, iArrayIndex);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_Data.GetEnumerator();
        }

        public bool IsFixedSize
        {
            get { return false; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        public ICollection Keys
        {
            get { return m_Data.Keys; }
        }

        public IDictionaryEnumerator GetEnumerator()
        {
            return m_Data.GetEnumerator();
        }

        public void Remove(object oKey)
        {
            
        }

        public object this[object oKey]
        {
            get
            {
                return get(oKey);
            }
            set
            {
                // Setting goes through Add, so it is silently dropped before Init, and
                // HybridDictionary.Add rejects a key that is already present rather than replacing
                // it.
                this.Add(oKey, value);
            }
        }

        public ICollection Values
        {
            get { return m_Data.Values; }
        }
        #endregion

        #region Accessors method
      
        public bool Contains(object key)
        {
            return (m_Data.Contains(key));
        }
        
        public virtual object get(object key)
        {
            if (m_Data != null)
            {
                return m_Data[key];
            }
            return null;
        }

        public void Add(object key, object value)
        {
            if (m_Data ==  null)
                return;
            m_Data.Add(key, value);
        }
        
        public void Clear()
        {
            m_Data = null;
        }
       
        public bool isInitialized()
        {
            if (m_Data == null)
                return false;
            return true;
        }

        public void Init()
        {
            m_Data = new HybridDictionary();
        }
        
        public bool containsKey(object key)
        {
            if (m_Data == null)
                return false;
            return m_Data.Contains(key);
        }
        
        
        /// <summary>
        /// Hands out the live store itself, so changes made through it show up in this provider.
        /// </summary>
        public HybridDictionary getWrappedData()
        {
            return m_Data;
        }

        #endregion
        

        public string getScope()
        {
            return "page";
        }

    }
}
