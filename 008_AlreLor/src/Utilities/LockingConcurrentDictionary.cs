/*
 * Wraps values in Lazy so that, when threads race in GetOrAdd, only the stored wrapper is
 * evaluated. The factory therefore runs at most once per key, and Lazy caches any exception it
 * throws.
 */
using System;
using System.Collections.Concurrent;

namespace AlreLor.Utilities
{
    public class LockingConcurrentDictionary<TKey, TValue>
    {
        public readonly ConcurrentDictionary<TKey, Lazy<TValue>> InternalDictionary;

        private readonly Func<TKey, Lazy<TValue>> _valueFactory;

        public LockingConcurrentDictionary(Func<TKey, TValue> valueFactory)
        {
            InternalDictionary = new ConcurrentDictionary<TKey, Lazy<TValue>>();
            _valueFactory = key => new Lazy<TValue>(() => valueFactory(key));
        }

        public TValue GetOrAdd(TKey key)
        {
            return InternalDictionary.GetOrAdd(key, _valueFactory).Value;
        }
    }
}
