/*
 * Dictionary of named values in which each key holds a Data record with three layers: the loaded
 * value (read), a written value (readWrite) and a UI value (uiData). The constructor fills read
 * from data, merges uiData, then adds entries derived by transformers. get resolves a key in the
 * order readWrite, uiData, read. Add writes readWrite for a new key but uiData for an existing
 * one, and hasChanged compares the readWrite layer against the others.
 */
using System;

using System.Collections;
using System.Collections.Specialized;

using GarsaVik.DataProvider.Transformers;

namespace GarsaVik.DataProvider.Data
{
	public abstract class DataObject :IDictionary, ICollection, IEnumerable
	{
		/// <summary>
		/// Maps each key to its Data record; the enumerators, Keys and Values expose this map
		/// directly, so enumerated values are Data records rather than resolved values.
		/// </summary>
		private System.Collections.Specialized.HybridDictionary m_Map;

	// Summary:
	//     Gets the number of elements contained in the collection.
		public int Count
 		{
    		get 
			{
				return m_Map.Count;
			}
  		}
	//
	// Summary:
	//     Gets a value indicating whether access to the collection is synchronized
	//     (thread safe).    
		public bool IsSynchronized
 		{
    		get 
			{
				return m_Map.IsSynchronized;
			}
  		}
	//
	// Summary:
	//     Gets an object that can be used to synchronize access to the collection.
		public object SyncRoot
 		{
    		get 
			{
				return m_Map.SyncRoot;
			}
  		}
        
        public void CopyTo (Array oArray, int iArrayIndex)
		{
			m_Map.CopyTo (oArray, iArrayIndex);
		}
		
        System.Collections.IEnumerator IEnumerable.GetEnumerator ()
		{
			return m_Map.GetEnumerator ();
		}
	
		public bool IsFixedSize
 		{
    		get 
			{
				return false;
			}
  		}
	
		public bool IsReadOnly
 		{
    		get 
			{
				return false;
			}
  		}
	
		public ICollection Keys
 		{
    		get 
			{
				return m_Map.Keys;
			}
  		}
	
		public IDictionaryEnumerator GetEnumerator ()
		{
			return m_Map.GetEnumerator ();
		}

		public void Remove(object oKey)
		{
		}
	

		/// <summary>
		/// Reading goes through get's layer order; writing goes through Add, so assigning to an
		/// existing key sets its uiData.
		/// </summary>
		public object this[object oKey]
 		{
    		get 
			{
				return this.get(oKey);
			}
    		set 
			{
				Add(oKey, value);
			}
  		}
	
		public ICollection Values
 		{
    		get 
			{
				return m_Map.Values;
			}
  		}

		public bool Contains (object key)
		{
			return m_Map.Contains (key);
		}

		/// <summary>
		/// For an existing key the value goes into uiData, for a new key into readWrite. For
		/// example, after Add("X", 1) on a missing key, get("X") returns 1 from readWrite.
		/// </summary>
		public virtual void Add (object key, object value)
		{
			if (m_Map.Contains (key))
			{
				((Data)m_Map[key]).uiData = value;
			}
			else
			{
				m_Map.Add(key, new Data (null, value, null));
			}        
		}
	
		/// <summary>
		/// Keys stay in place and only the readWrite layer is cleared, so get then falls back to
		/// uiData or read.
		/// </summary>
		public void Clear ()
		{
			IDictionaryEnumerator i = m_Map.GetEnumerator ();
			while (i.MoveNext ())
					((Data) i.Value).readWrite = null;
		}
	
	// Constructor
		public DataObject(HybridDictionary data,	ArrayList transforms, HybridDictionary uiData)
		{
			// Loaded values go into the read layer of new records.
			m_Map = new HybridDictionary();
			IDictionaryEnumerator d = null;
			if (data != null)
			{
				d = data.GetEnumerator();
				while (d.MoveNext())
				{
					Data _data = new Data(data[d.Key], null, null);
					m_Map.Add(d.Key, _data);
				}
			}
			if (uiData != null)
			{
				d = uiData.GetEnumerator();
				while (d.MoveNext())
				{
					// UI values fill the uiData layer of keys already loaded, or create records
					// holding only uiData.
					if (m_Map.Contains(d.Key) == true)
					{
						((Data)m_Map[d.Key]).uiData = uiData[d.Key];
					}
					else
					{
						Data _data = new Data(null, null, uiData[d.Key]);
						m_Map.Add(d.Key, _data);
					}
				}
			}
			if (transforms != null)
			{
				IEnumerator eTransforms = transforms.GetEnumerator ();
				while (eTransforms.MoveNext ())
				{
					AttributeTransformer tr = (AttributeTransformer) eTransforms.Current;
					Object key = tr.getAttributeName ();
					Object uiKey = tr.getUIAttributeName();
					
					// Each transformer converts the read value of its source key and stores the
					// result as a new read-only entry under its UI key. The UI key must not exist
					// yet, because HybridDictionary.Add throws on a duplicate key.
					m_Map.Add(uiKey, new Data(tr.transform(((Data)m_Map[key]).read), null, null));
				}
			}
		}

		/// <summary>
		/// Returns readWrite if set, otherwise uiData, otherwise read. A key with read "a" and
		/// uiData "b" returns "b"; an unknown key returns null.
		/// </summary>
		public object get(object key)
		{
			object retVal = null;
			if(m_Map.Contains(key))
			{
				if (((Data)m_Map[key]).readWrite != null)
				{
					retVal =  ((Data)m_Map[key]).readWrite;
				}
				else
				{
					if (((Data)m_Map[key]).uiData != null)
					{
						retVal =  ((Data)m_Map[key]).uiData;
					}
					else
					{
						retVal =  ((Data)m_Map[key]).read;
					}
				}
			}
			return retVal;	
		}
		
		/// <summary>
		/// The key must exist. A null readWrite means unchanged. Otherwise readWrite is compared
		/// with uiData, or with read when uiData is null, and an empty string counts the same as
		/// null. For example, readWrite "a" with read "b" gives true, and readWrite "" with nothing
		/// else set gives false.
		/// </summary>
		public Boolean hasChanged(object key)
		{
			if (((Data)m_Map[key]).readWrite == null)
			{
				return false;
			}
			object oldValue = ((Data)m_Map[key]).readWrite;
			object newValue = null;
			if (((Data)m_Map[key]).uiData != null)
			{
				newValue =((Data)m_Map[key]).uiData;
			}
			if (newValue == null)
			{
				newValue = ((Data)m_Map[key]).read;
			}
			if (oldValue == null)
			{
				return (newValue != null);
			}
			if (oldValue.Equals(""))
			{
				return (newValue != null && !newValue.Equals(""));
			}
			return (!oldValue.Equals(newValue));
		} 
		
		public String toString()
		{
		return  "fabrikam" ;
			
		}
	}
}
