using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Prinotec
{
    // This class is an extremely simple list substitute. It can only handle PlxProxyObjects,
    // and its sole purpose is to (later) be able to selectively update the python selection list.
    public class Selection : IList<PlxProxyObject>
    {
        /// <summary>
        /// Every change is sent to the server, and the local list is replaced by what the server
        /// returns. The local list is never edited directly, except through the explicit
        /// IList.Insert, which bypasses the server.
        /// </summary>
        private readonly PlxProxyServer server_;
        private List<PlxProxyObject> objects_;

        internal Selection(PlxProxyServer server)
        {
            server_ = server;
            objects_ = new List<PlxProxyObject>();
        }

        /// Overloads

        // Returns an array copy of the stored objects. Especially useful for iterations over the stored values.
        public static implicit operator PlxProxyObject[] (Selection selection)
        {
            // The array is a snapshot, so later changes to the selection do not affect it.
            return selection.objects_.ToArray();
        }

        public static Selection operator +(Selection left, PlxProxyObject right)
        {
            // Mutates and returns the left operand rather than a new Selection, so "a + x" also
            // changes a.
            return left + new PlxProxyObject[] { right };
        }

        public static Selection operator +(Selection left, PlxProxyObject[] right)
        {
            left.Append(right);
            return left;
        }

        public static Selection operator -(Selection left, PlxProxyObject right)
        {
            return left - new PlxProxyObject[] { right };
        }

        public static Selection operator -(Selection left, PlxProxyObject[] right)
        {
            left.Remove(right);
            return left;
        }

        public PlxProxyObject this[int index]
        {
            get => objects_[index];
            // The local list is changed first, then the whole list is sent to the server with
            // "set", which replaces the local list again.
            set
            {
                // Insert our single object primitive.
                objects_[index] = value;
                // And sends our result in a set
                Set(objects_.ToArray());
            }
        }

        // Returns the number of elements
        public int Count => objects_.Count;


        #region Implementation of IList
        bool ICollection<PlxProxyObject>.IsReadOnly => ((ICollection<PlxProxyObject>)objects_).IsReadOnly;

        void ICollection<PlxProxyObject>.CopyTo(PlxProxyObject[] array, int arrayIndex)
        {
            objects_.CopyTo(array, arrayIndex);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return objects_.GetEnumerator();
        }

        void IList<PlxProxyObject>.Insert(int index, PlxProxyObject item)
        {
            objects_.Insert(index, item);
        }
        #endregion

        // This command simply requests an updated list from the server.
        public void Refresh()
        {
            objects_ = server_.CallSelectionCommand("get");
        }

        // The set command replaces the selection's current objects with its argument's
        public void Set(params PlxProxyObject[] items)
        {
            objects_ = server_.CallSelectionCommand("set", items);
        }

        public void Add(PlxProxyObject item)
        {
            objects_ = server_.CallSelectionCommand("append", new PlxProxyObject[] { item });
        }

        public void Append(params PlxProxyObject[] items)
        {
            objects_ = server_.CallSelectionCommand("append", items);
        }

        public void Clear()
        {
            // Calling Set with no items sends an empty "set", which clears the selection on the
            // server.
            Set();
        }

        // Returns true if the searched object is in our internal list
        public bool Contains(PlxProxyObject item)
        {
            return objects_.Contains(item);
        }

        // Ability to iterate over objects_
        public IEnumerator<PlxProxyObject> GetEnumerator()
        {
            return objects_.GetEnumerator();
        }

        // Returns the index in objects_ of the specified element, if there is one. Otherwise, returns -1
        public int IndexOf(PlxProxyObject item)
        {
            return objects_.IndexOf(item);
        }

        public bool Remove(PlxProxyObject item)
        {
            objects_ = server_.CallSelectionCommand("remove", new PlxProxyObject[] { item });
            // The result depends only on whether the server returned a list, not on whether the
            // item was actually present.
            return objects_ != null;
        }

        public bool Remove(params PlxProxyObject[] items)
        {
            objects_ = server_.CallSelectionCommand("remove", items);
            return objects_ != null;
        }

        public void RemoveAt(int index)
        {
            // Valid indexes are 0 to Count-1. Removal goes through the server by object, not by
            // position.
            if (index < objects_.Count && index >= 0)
            {
                Remove(objects_[index]);
            }
            else
                throw new IndexOutOfRangeException();
        }

        public void Pop()
        {
            var count = objects_.Count;
            // Does nothing on an empty selection and returns nothing.
            if (count > 0)
                RemoveAt(count - 1);
        }

        public override string ToString()
        {
            return "[" + string.Join(", ", objects_.Select(obj => obj.ToString())) + "]";
        }
    }
}
