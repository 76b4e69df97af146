namespace Prinotec
{
   using System;
   using System.Collections.Generic;
   using System.Linq;

   /// <summary>
   /// Britetor Property lists for client-side caching.
   /// Avoids sending the same request for the same property
   /// multiple times.
   /// </summary>
   public class PlxPropertyList
   {
      private readonly PlxProxyServer server_;
      private readonly PlxProxyObjectListable listableParent_;
      private readonly string propertyName_;
      private readonly PlxProxyObject phaseObject_;
      private readonly PlxProxyObject[] ownersCache_;


      internal PlxPropertyList(
          PlxProxyServer server,
          PlxProxyObjectListable listableParent,
          string propertyName,
          PlxProxyObject phaseObject = null)
      {
         server_ = server;
         listableParent_ = listableParent;
         // The cache size is fixed from the parent's count at construction. If the parent grows
         // later, indexes past the original size fall outside the array.
         ownersCache_ = new PlxProxyObject[listableParent_.Count];
         propertyName_ = propertyName;
         phaseObject_ = phaseObject;
      }

      /// <summary>
      /// Retrieves staged properties for given index or range of indexes
      /// from the Prinotec server through a list request.
      /// </summary>
      /// <param name="start"> Start position in the list </param>
      /// <param name="end">End position in the list (if getting range)</param>
      /// <returns>A staged property value </returns>
      private dynamic GetStagedPropertiesForIndex_(int start, int end = -1)
      {
         if (phaseObject_ == null)
         {
            // The range form takes end as exclusive. With start=2 and end=5 the owners at 2, 3 and
            // 4 are requested.
            throw new NullReferenceException(
                "Cannot query staged properties without a phase object");
         }
         EnsureObjectsCacheExistsForIndex_(start, end);

         return end == -1 ?
             server_.GetObjectProperty(ownersCache_[start], propertyName_, phaseObject_) :
             server_.GetObjectsProperty(ownersCache_.Skip(start).Take(end - start).ToArray(), propertyName_, phaseObject_);
      }

      /// <summary>
      /// Retrieves regular properties for given index or range of indexes
      /// from the Prinotec server through a list request.
      /// </summary>
      /// <param name="start">Start position in the list</param>
      /// <param name="end">End position in the list (if getting range)</param>
      /// <returns>A property value</returns>
      private dynamic GetPropertiesForIndex_(int start, int end = -1)
      {
         EnsureObjectsCacheExistsForIndex_(start, end);

         if (end == -1)
         {
            // "memberindex" and "membersublist" are the server's own list method names and need to
            // stay exactly as written.
            return server_.CallListableMethod(listableParent_, "memberindex", start, -1, propertyName_) as PlxProxyProperty;
         }
         return server_.CallListableMethod(listableParent_, "membersublist", start, end, propertyName_) as List<object>;
      }

      /// <summary>
      /// Retrieves property values from the Prinotec server through a
      /// batch list request.
      /// </summary>
      /// <returns>A List of the property values</returns>
      private List<object> GetValue_()
      {
         // This fetches all owners in one request through the parent's range indexer, without
         // using ownersCache_.
         var owners = listableParent_[0, listableParent_.Count].ToArray();
         var values = server_.GetObjectsProperty(owners, propertyName_, phaseObject_);

         return values.Select(property =>
         {
            // Staged properties are unwrapped to their values. Everything else is returned as it
            // is.
            return property is PlxProxyIPStaged ?
                  ((PlxProxyIPStaged)property).Value : property;
         }).ToList();
      }

      /// <summary>
      /// Ensures that cache (ownersCache_) of objects in a property
      /// is filled based on the given indexes (from, to).
      /// </summary>
      /// <param name="start">Start position in the list cache</param>
      /// <param name="end">End position in the list cache (if getting range)</param>
      private void EnsureObjectsCacheExistsForIndex_(int start, int end = -1)
      {
         // When end is -1, Math.Max turns it into start+1, so one slot gets filled. For start=3
         // the loop covers only index 3.
         var realEnd = Math.Max(end, start + 1);
         int storageIdx = start;
         while (start < realEnd)
         {
            if (ownersCache_[storageIdx] == null)
            {
               ownersCache_[storageIdx] = (PlxProxyObject)listableParent_[storageIdx];
            }
            start++;
            storageIdx++;
         }
      }

      /// <summary>
      /// Return property value for given index.
      /// </summary>
      /// <param name="index">Index</param>
      /// <returns> Property value </returns>
      public dynamic this[int index]
      {
         get
         {
            // Only the getter checks bounds. The setter and the range indexer rely on the array
            // throwing.
            if ((index >= Count) || (index < 0))
            {
               throw new IndexOutOfRangeException();
            }

            return phaseObject_ != null ?
                GetStagedPropertiesForIndex_(index) :
                GetPropertiesForIndex_(index);
         }
         set
         {
            var args = new List<dynamic>();
            args.Add(value);
            if (phaseObject_ != null)
            {
               // With a phase set the argument order becomes (phase, value). Without one it is
               // just (value).
               args.Insert(0, phaseObject_);
            }

            // The setter looks up the property object through the unstaged path even when a phase
            // is set. The phase goes only into the arguments.
            PlxProxyProperty prop = GetPropertiesForIndex_(index);
            server_.SetObjectProperty(prop, args.ToArray());
         }
      }

      /// <summary>
      /// List of property values from given range of indexes [start, end).
      /// </summary>
      /// <param name="start">Start index</param>
      /// <param name="end">End index</param>
      /// <returns> List of values in given range </returns>
      public List<dynamic> this[int start, int end]
      {
         get
         {
            // The unstaged path gives the property proxies, the staged path the values for the
            // phase (held objects, or staged proxies of primitives).
            return phaseObject_ != null ?
                GetStagedPropertiesForIndex_(start, end) :
                GetPropertiesForIndex_(start, end);
         }
      }

      /// <summary>
      /// Property list to value.
      /// </summary>
      /// <returns> List of property values </returns>
      public List<dynamic> Value
      {
         get
         {
            return GetValue_();
         }
      }

      /// <summary>
      /// Length of list parent.
      /// </summary>
      public int Count
      {
         get
         {
            return listableParent_.Count;
         }
      }
   }
}
