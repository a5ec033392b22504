/*
 * Wraps a key and its child items so a grouping can be bound and enumerated; enumerating a
 * Grouping yields its Children, and both constructors mark it available.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;


namespace Models
{
    public class Grouping<K, T> : IEnumerable<T>
    {
        public K Key { get; private set; }
        public IEnumerable<T> Children { get; private set; }

        public Grouping(IGrouping<K, T> source)
        {
            Key = source.Key;
            // ToList copies the group's items once, so the LINQ grouping is not re-enumerated on
            // each pass over Children.
            Children = source.ToList();
            IsAvailable = true;
        }

        public Grouping(K key, List<T> sourceList)
        {
            Key = key;
            // Stores the given list itself, so later changes to that list show through Children.
            Children = sourceList;
            IsAvailable = true;
        }

        public string Description
        {
            get
            {
                return String.Empty;
            }
        }

        IEnumerator<T> IEnumerable<T>.GetEnumerator()
        {
            return Children.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return Children.GetEnumerator();
        }

        public bool IsAvailable
        {
            get;
            set;
        }
    }
}
