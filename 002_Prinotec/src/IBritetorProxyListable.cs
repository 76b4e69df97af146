/*
 * Describes a non-generic enumerable collection with an identifier, count, read/write indexing and
 * range reads.
 */
using System.Collections;
using System.Collections.Generic;

namespace Prinotec
{
    internal interface IPlxProxyListable : IEnumerable
    {
        string Guid { get; }
        object this[int index] { get; set; }

        List<PlxProxyObject> this[int start, int end] { get; }
        int Count { get; }
    }
}
