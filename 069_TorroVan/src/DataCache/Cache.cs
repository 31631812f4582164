/*
 * Stores values by key in memory, each stamped at Put with its own expiration time; Get returns
 * default(V) for a missing or expired key and removes an expired entry. One private lock object
 * guards every dictionary access.
 */
using System;
using System.Collections.Generic;

namespace TorroVan.DataCache
{
	public class Cache<K, V>
	{
		public const int TimeoutSeconds = 21600; // 6 hours
		private int _timeoutSeconds;

		private Dictionary<K,CacheItem<V>> items = new Dictionary<K,CacheItem<V>>();
		private object _locker;

		public Cache()
			: this(TimeoutSeconds)
		{ }

		public Cache(int timeoutSeconds)
		{   
			this._timeoutSeconds = timeoutSeconds;
			this._locker = new object();
		}

		public void Put(K key, V value)
		{
			Put(key, value, this._timeoutSeconds);
		}

		public void Put(K key, V value, int timeoutSeconds)
		{
			lock (_locker)
			{
				if (items.ContainsKey(key))
				{
					items.Remove(key);
				}
				items.Add(key, new CacheItem<V>(timeoutSeconds, value));
			}
		}

		public V Get(K key)
		{
			CacheItem<V> item = null;
			lock (_locker)
			{
				if (items.ContainsKey(key))
				{
					item = items[key];
					// Expired only when strictly before now: stored at 10:00:00 with 60 seconds,
					// Get still returns the value at exactly 10:01:00 and returns default(V),
					// removing the entry, any time after.
					if (item.expirationTime.CompareTo(DateTime.Now) < 0)
					{
						items.Remove(key);
						return default(V);
					} 
					else
					{
						return item.data;
					}
				}
				else
				{
					return default(V);
				}
			}
		}

		public void Remove(K key)
		{
			lock (_locker)
			{
				if (items.ContainsKey(key))
				{
					items.Remove(key);
				}
			}
		}

		public bool Contains(K key)
		{
			bool b;
			lock (_locker)
			{
				// Checks presence only: an expired entry still counts here until a Get removes it.
				b = items.ContainsKey(key);
			}
			return b;
		}

		private class CacheItem<T2>
		{
			public DateTime expirationTime;
			public T2 data;
			public CacheItem(int timeoutSeconds, T2 data)
			{
				expirationTime = DateTime.Now.AddSeconds(timeoutSeconds);
				this.data = data;
			}
		}
	}
}
