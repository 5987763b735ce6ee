/*
 * Keeps plugin descriptors in a hashtable keyed by descriptor name. As a MarshalByRefObject, the
 * list and its enumerator can be used by reference across application domains. Enumeration and
 * ToArray both walk the hashtable's values, so their order follows the hashtable rather than the
 * order of insertion.
 */
using System;
using System.Collections;
using System.Runtime.Remoting.Lifetime;

namespace BranoMex.Hydra
{
    public class PluginList : MarshalByRefObject, IEnumerable
    {
        #region Implementation
        private readonly Hashtable fPlugins;

        public class Enumerator : MarshalByRefObject, IEnumerator
        {
            private readonly IEnumerator fEnumerator;

            public Enumerator(PluginList owner)
            {
                // Walks the live value collection, so adding or removing plugins during
                // enumeration makes the next MoveNext throw InvalidOperationException.
                fEnumerator = owner.fPlugins.Values.GetEnumerator();
            }

            public bool MoveNext()
            {
                return fEnumerator.MoveNext();
            }

            public void Reset()
            {
                fEnumerator.Reset();
            }

            public object Current
            {
                get { return fEnumerator.Current; }
            }
        }
        #endregion

        #region Public Properties
        [System.Runtime.CompilerServices.IndexerName("Items")]
        public PluginDescriptor this[string name]
        {
            // An unknown name yields null; a null name makes Hashtable throw
            // ArgumentNullException.
            get { return (PluginDescriptor)fPlugins[name]; }
        }
        #endregion

        #region Construction
        public PluginList()
        {
            fPlugins = new Hashtable();
        }
        #endregion

        #region Public
        public void Add(PluginDescriptor plugin)
        {
            // Hashtable.Add throws ArgumentException on a duplicate name, so two plugins sharing a
            // name cannot both be listed.
            fPlugins.Add(plugin.Name, plugin);
        }

        public void Remove(PluginDescriptor plugin)
        {
            // Removes whatever entry has this name, even if it is a different descriptor instance.
            fPlugins.Remove(plugin.Name);
        }

        public IEnumerator GetEnumerator()
        {
            return new Enumerator(this);
        }

		public PluginDescriptor[] ToArray()
		{
			// Sized from the current count, and filled in hashtable order.
			PluginDescriptor[] plugins = new PluginDescriptor[fPlugins.Count];
			
			ICollection vals = fPlugins.Values;
			if (vals != null) {
				int count = 0;
				IEnumerator valEnum = vals.GetEnumerator();
				if (valEnum != null) {
					try {
						while (valEnum.MoveNext())
						{
							plugins[count] = (PluginDescriptor)valEnum.Current;
							count++;
						}
					} finally {
						if (valEnum is IDisposable) {
							(valEnum as IDisposable).Dispose();
						}
					}
				}
			}
			
			return plugins;		
		}
        #endregion

    }
}
