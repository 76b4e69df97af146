/*
 * Keeps points by id in a SpatialElements and picks them from its Frustum results, called with
 * mustContain false, so a point counts whenever its clipped part is not empty.
 */
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// Points by id, for picking by frustum (see SpatialElements for the frustum convention). A
    /// miss gives t = -1.
    /// </summary>
    public partial class PointTree
    {
        public PointTree(double minX, double maxX, double minY, double maxY, double minZ, double maxZ)
        {
            _nativeTree = new SpatialElements();
        }

        public void AddPoint(ulong id, Vec3 point)
        {
            _nativeTree.Add(id, point);
        }

        public ManagedResult TraceFrustumSingle(Vec3 origin, Mat4 frustum)
        {
            // t = -1 marks no hit yet; the first hit replaces it, and a later hit replaces it only
            // when nearer.
            var best = new ManagedResult { t = -1.0 };
            foreach (var (index, t, hit) in _nativeTree.Frustum(origin, frustum, false))
            {
                if (best.t < 0 || t < best.t) best = new ManagedResult { id = _nativeTree.Ids[index], t = t, hit = hit };
            }
            return best;
        }

        public List<ManagedResult> TraceFrustumMulti(Vec3 origin, Mat4 frustum)
        {
            var results = new List<ManagedResult>();
            foreach (var (index, t, hit) in _nativeTree.Frustum(origin, frustum, false))
            {
                // Every hit is kept, in the order Frustum returns them, each with the id stored at
                // its element index.
                results.Add(new ManagedResult { id = _nativeTree.Ids[index], t = t, hit = hit });
            }
            return results;
        }
    }
}
