using System.Runtime.CompilerServices;

namespace Raptor
{
    /// <summary>
    /// Represents a bidirectional map.
    /// This class is strictly to be used within the Raptor Data Source project
    /// </summary>
    /// <typeparam name="K">Data type used as keys</typeparam>
    /// <typeparam name="V">Data type used as values</typeparam>
    public class BidirectionalDictionary<K, V> : System.Collections.Generic.Dictionary<K, V>
    {
        /// <summary>
        /// The reverse map, kept in step by Add, so GetKey finds every value added.
        /// </summary>
        public BidirectionalDictionary<V, K> Inverted
        {
            get; private set;
        }

        public BidirectionalDictionary()
        {
            // The private constructor links the two maps to each other without creating a third
            // map, which would otherwise recurse without end.
            this.Inverted = new BidirectionalDictionary<V, K> (this);
        }

        BidirectionalDictionary (BidirectionalDictionary<V, K> original)
        {
            this.Inverted = original;
        }

        /// <summary>
        /// Adds the pair to this map and its reverse to Inverted (collection initialisers call this).
        /// </summary>
        public new void Add(K key, V value)
        {
            base.Add(key, value);
            ((System.Collections.Generic.Dictionary<V, K>)Inverted).Add(value, key);
        }

        /// <summary>
        /// Gets the value given its associated key
        /// </summary>
        /// <param name="key"> A valid key to retrieve</param>
        /// <returns> The value associated with the supplied key</returns>
        public V GetValue(K key) 
        {
            // Throws KeyNotFoundException for an absent key.
            return this[key];
        }
        
        /// <summary>
        /// Gets the key given its associated value
        /// </summary>
        /// <param name="value">A valid value to retrieve</param>
        /// <returns> The key associated with the supplied value</returns>
        public K GetKey(V value)
        {
            // Looks the value up in the reverse map, which throws KeyNotFoundException for a value
            // it does not hold.
            return Inverted[value];
        }
    }
}
