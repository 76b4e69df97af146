/*
 * Unit tests that pin down, with hand-worked answers, the results of the geometry libraries'
 * spatial indexes and interpolators. The indexes covered are KD trees, an R-tree, triangle and
 * point trees picked by ray and frustum, elevation and tetrahedron caches, and a vertical-line
 * mesh query; plane fitting and kriging are covered too. Each test builds a small index, queries
 * it, and compares against values traced from the data it put in. Two tests go beyond single
 * queries: one queries freshly built indexes from 8 threads and counts mismatches, and the other
 * drops undisposed caches and checks that the managed heap does not keep growing. No state is
 * shared between tests.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using SYMENIA.CalroTec.Geometry;
using SYMENIA.ManagedGeometry;
using SYMENIA.NativeAlgorithms;
using Xunit;

namespace CytaDex.Tests
{
    public class SpatialTests
    {
        [Fact]
        public void KdTreesFindNearestAndRejectRepeatedPositions()
        {
            using (var tree = new IntegerKDTree2D())
            {
                double x = 0, y = 0;
                int id = -1;
                // An empty tree reports a miss through the return value, so the ref outputs must
                // not be read after false.
                Assert.False(tree.FindNearest(1, 1, ref x, ref y, ref id));
                Assert.True(tree.InsertNode(0, 0, 10));
                Assert.True(tree.InsertNode(5, 5, 11));
                Assert.True(tree.InsertNode(2, 1, 12));
                // A second node at (5, 5) is expected to be refused even under a new id, so that
                // position keeps id 11.
                Assert.False(tree.InsertNode(5, 5, 13));
                // From (4, 4.5) the squared distance to (5, 5) is 1 + 0.25 = 1.25, against 16.25
                // to (2, 1) and 36.25 to (0, 0).
                Assert.True(tree.FindNearest(4, 4.5, ref x, ref y, ref id));
                Assert.Equal((5.0, 5.0, 11), (x, y, id));
                // The result fits the order xmin, xmax, ymin, ymax: x -1..2 and y -1..1 hold (0,
                // 0) and (2, 1), the latter on the edge. The ids are sorted because their order is
                // not pinned.
                Assert.Equal(new[] { 10, 12 }, tree.GetPointsInBoundingBox(-1, 2, -1, 1).OrderBy(i => i));
            }
            using (var values = new DoubleKDTree2D())
            {
                values.InsertNode(0, 0, 1.0);
                values.InsertNode(10, 0, 3.0);
                values.InsertNode(0, 10, 5.0);
                values.InsertNode(100, 100, 1000.0);
                double average = 0;
                // From (1, 1) the three nearest hold 1, 3 and 5, at distances of about 1.4, 9.1
                // and 9.1, and 1000 is left out. The expected 3 is their plain mean; weighting by
                // distance would pull it toward 1.
                Assert.True(values.FindKNearestAverage(1, 1, 3, ref average));
                Assert.Equal(3.0, average, 12);
                // farthest first, as x, y, value triples
                Assert.Equal(new[] { 10.0, 0, 3, 0, 0, 1 }, values.FindKNearest(1, 0, 2));
            }
            // Index 2 repeats index 1, so this index is expected to keep repeated points, unlike
            // IntegerKDTree2D.
            var points = new Points2(new[] { new Vec2(0, 0), new Vec2(1, 0), new Vec2(1, 0), new Vec2(3, 0) });
            var kd = new KdTree2(points);
            // Radius 1 around (0.9, 0) reaches both copies of (1, 0) at 0.1 and (0, 0) at 0.9, but
            // not (3, 0) at 2.1. The result is expected nearest first.
            Assert.Equal(new[] { 1, 2, 0 }, kd.RadiusSearch(new Vec2(0.9, 0), 1.0, true));
        }

        [Fact]
        public void RTreeFindsBlocksByPointBoxSegmentAndDistance()
        {
            // Box i spans x from i to i + 1 and carries 100 + i, so neighbours share a face at
            // every whole x.
            var boxes = Enumerable.Range(0, 50).Select(i => Tuple.Create(new Vec3(i, 0, 0), new Vec3(i + 1, 1, 1), 100 + i)).ToList();
            using (var tree = new RTree(boxes))
            {
                Assert.Equal(107, tree.BlockAt(new Vec3(7.5, 0.5, 0.5)));
                // y = 2 is above every box, which gives null rather than an id.
                Assert.Null(tree.BlockAt(new Vec3(7.5, 2, 0.5)));
                // x = 11 is the face shared by boxes 10 and 11, and both are expected, so faces
                // count as inside.
                Assert.Equal(new[] { 110, 111 }, tree.BlocksAt(new Vec3(11, 0.5, 0.5)));
                Assert.Equal(new[] { 102, 103, 104 }, tree.IntersectSegment(new Vec3(2.5, 0.5, 0.5), new Vec3(4.5, 0.5, 0.5)));
                // From x = 60, box 149 is 10 away and box 148 is 11 away. The result is sorted
                // because KnnSearch order is not pinned.
                Assert.Equal(new[] { 148, 149 }, tree.KnnSearch(new Vec3(60, 0.5, 0.5), 2).OrderBy(v => v));
            }
        }

        [Fact]
        public void GeometryTreePicksByRayFrustumAndCrossings()
        {
            using (var tree = new GeometryTree(0, 10, 0, 10, 0, 10))
            {
                tree.AddTriangle(7, new Vec3(0, 0, 1), new Vec3(10, 0, 1), new Vec3(0, 10, 1));
                tree.AddTriangle(8, new Vec3(0, 0, 3), new Vec3(10, 0, 3), new Vec3(0, 10, 3));
                // The ray falls straight down from z = 10, so with a unit direction t is the
                // distance: 10 - 3 = 7 to triangle 8, which lies above triangle 7.
                GeometryTree.ManagedResult hit = tree.TraceRay(new Vec3(1, 1, 10), new Vec3(0, 0, -1));
                Assert.Equal((8ul, 7.0), (hit.id, hit.t));
                // (9, 9) has x + y = 18, outside both triangles (x + y ≤ 10), so a miss shows as a
                // negative t.
                Assert.True(tree.TraceRay(new Vec3(9, 9, 10), new Vec3(0, 0, -1)).t < 0);
                // a box frustum x, y in 0.5..1.5 and z in 0..2 (clip space -1..1)
                var frustum = new Mat4(2, 0, 0, -2, 0, 2, 0, -2, 0, 0, 1, -1, 0, 0, 0, 1);
                GeometryTree.ManagedResult single = tree.TraceFrustumSingle(new Vec3(1, 1, 10), frustum);
                // The matrix maps x to 2x - 2, y to 2y - 2 and z to z - 1. Only z = 1 falls in
                // 0..2, so triangle 7 is picked although triangle 8 is nearer the eye.
                Assert.Equal(7ul, single.id);
                Assert.Single(tree.TraceFrustumMulti(new Vec3(1, 1, 10), frustum, false));
                // Only the last argument differs from the call above, and it alone turns one hit
                // into none.
                Assert.Empty(tree.TraceFrustumMulti(new Vec3(1, 1, 10), frustum, true));
                var crossings = new GeometryTree.SegmentIntersections();
                tree.GetSegmentTriangleIntersections(new Vec2(-1, 5), new Vec2(11, 5), crossings);
                // The line y = 5 crosses the edge x = 0 and the hypotenuse x + y = 10 at x = 5.
                // Both triangles share these crossings in plan, yet each point is expected once.
                Assert.Equal(new[] { new Vec2(0, 5), new Vec2(5, 5) }, crossings.GetManagedResult());
            }
            using (var points = new PointTree(0, 1, 0, 1, 0, 1))
            {
                points.AddPoint(1, new Vec3(5, 5, 5));
                points.AddPoint(2, new Vec3(1, 1, 0.5));
                var frustum = new Mat4(2, 0, 0, -2, 0, 2, 0, -2, 0, 0, 1, -1, 0, 0, 0, 1);
                // Point 2 at (1, 1, 0.5) lies inside the box frustum; point 1 at (5, 5, 5) does
                // not.
                Assert.Equal(2ul, points.TraceFrustumSingle(new Vec3(1, 1, 10), frustum).id);
                // This matrix needs x, y and z in 99..101 to reach clip space, which holds neither
                // point.
                Assert.True(points.TraceFrustumSingle(new Vec3(1, 1, 10), new Mat4(1, 0, 0, -100, 0, 1, 0, -100, 0, 0, 1, -100, 0, 0, 0, 1)).t < 0);
            }
        }

        [Fact]
        public void CachesInterpolateInsideAndGiveNaNOutside()
        {
            using (var cache = new ElevationCache(0, 10, 0, 10))
            {
                // a plane rising 1 in x: z = x
                cache.AddTriangle(new Vec3d(0, 0, 0), new Vec3d(10, 0, 10), new Vec3d(0, 10, 0), 4);
                double distance = -1;
                int id = -1;
                // (2.5, 3) is inside the triangle, so z = x = 2.5, with distance 0 and the
                // triangle's id 4.
                Assert.Equal(2.5, cache.GetElevationAtPoint(2.5, 3, 0.001, ref distance, ref id), 12);
                Assert.Equal((0.0, 4), (distance, id));
                // x + y = 16 there, outside the triangle, and the tolerance of 0.001 does not
                // reach it.
                Assert.True(double.IsNaN(cache.GetElevationAtPoint(8, 8, 0.001)));
                // The point is 0.05 outside the edge x = 0, within the tolerance 0.1. The expected
                // 0 is the value at the edge point (0, 5), not the plane extended to -0.05.
                Assert.Equal(0.0, cache.GetElevationAtPoint(-0.05, 5, 0.1), 12);
            }
            using (var tets = new TetrahedronLerpCache(0, 1, 0, 1, 0, 1))
            {
                // Each vertex is given as x, y, z and a value (1, 2, 3 and 5), and 9 is the id.
                // The values vary linearly as 1 + x + 2y + 4z.
                tets.AddTetrahedron(0, 0, 0, 1, 1, 0, 0, 2, 0, 1, 0, 3, 0, 0, 1, 5, 9);
                double distance = -1;
                int id = -1;
                // At (0.2, 0.2, 0.2) this gives 1 + 0.2 + 0.4 + 0.8 = 2.4.
                Assert.Equal(1 + 0.2 + 0.2 * 2 + 0.2 * 4, tets.GetValueAtPoint(0.2, 0.2, 0.2, 0.001, ref distance, ref id), 12);
                Assert.Equal(9, id);
                Assert.True(double.IsNaN(tets.GetValueAtPoint(2, 2, 2, 0.001, ref distance)));
            }
            // a closed box from z = 0 to 2: the vertical line crosses top then bottom
            var box = new Mesh(new Points3(new[] {
                new Vec3(0, 0, 0), new Vec3(1, 0, 0), new Vec3(1, 1, 0), new Vec3(0, 1, 0),
                new Vec3(0, 0, 2), new Vec3(1, 0, 2), new Vec3(1, 1, 2), new Vec3(0, 1, 2) }),
                new Indices(new[] { 0, 2, 1, 0, 3, 2, 4, 5, 6, 4, 6, 7, 0, 1, 5, 0, 5, 4, 1, 2, 6, 1, 6, 5, 2, 3, 7, 2, 7, 6, 3, 0, 4, 3, 4, 7 }));
            using (var query = new CytaDex.VolumeMeshQueryCache(box))
            {
                Assert.Equal(new[] { 2.0, 0.0 }, query.FindVerticalIntersections(0.5, 0.5));
                // The same vertical is asked a second time and must give the same pair.
                Assert.Equal(new[] { 2.0, 0.0 }, query.FindVerticalIntersections(0.5, 0.5 + 0.0));
                // (3, 3) is outside the box's 1 x 1 footprint.
                Assert.Empty(query.FindVerticalIntersections(3, 3));
            }
        }

        [Fact]
        public void FitPlaneFindsTheLeastSquaresPlane()
        {
            // points on z = 2x - y + 3, scattered over a wide flat box
            using (var fit = new FitPlane(5, new Vec3(10, 8, 1)))
            {
                var xy = new[] { (0.0, 0.0), (10.0, 0.0), (0.0, 8.0), (10.0, 8.0), (4.0, 3.0) };
                for (int i = 0; i < xy.Length; i++) fit.SetPoint(i, xy[i].Item1, xy[i].Item2, 2 * xy[i].Item1 - xy[i].Item2 + 3);
                Plane plane = fit.GetPlane();
                // (7, 5) is not a data point; the fitted plane should give 14 - 5 + 3 = 12 there,
                // since all five points lie on that plane.
                Assert.Equal(2 * 7 - 5 + 3, plane.CalcZ(7, 5), 9);
            }
        }

        [Theory]
        [InlineData(PointSelection.NearestPoints, 0)]
        [InlineData(PointSelection.All, 1)]
        [InlineData(PointSelection.Octant, 1)]
        public void KrigingReturnsDataValuesAtDataPoints(PointSelection selection, int drift)
        {
            var data = new[] { (0.0, 0.0, 1.0), (10.0, 0.0, 2.0), (0.0, 10.0, 4.0), (10.0, 10.0, 3.0), (5.0, 5.0, 7.0), (2.0, 7.0, 5.0) };
            using (var kriging = new Kriging3d(data.Length, drift, Semivariogram.Spherical, selection))
            {
                kriging.NumNearestPoints = 6;
                // Every pair of data points is farther apart than this range, the closest being
                // (5, 5) and (2, 7) at about 3.6.
                kriging.Range = 1.0;
                kriging.Sill = 1.0;
                kriging.Nugget = 0.0;
                for (int i = 0; i < data.Length; i++) kriging.SetDataPoint(i, data[i].Item1, data[i].Item2, data[i].Item3);
                // Cache is called once every data point is set and before any estimate.
                kriging.Cache();
                // With a nugget of 0, each data value is expected back at its own point to 6
                // places.
                foreach (var d in data) Assert.Equal(d.Item3, kriging.CalculateSinglePoint(d.Item1, d.Item2), 6);
                double between = kriging.CalculateSinglePoint(4, 4);
                // An estimate between the data should stay within their smallest and largest
                // values, 1 and 7.
                Assert.InRange(between, 1.0, 7.0);
            }
            using (var kriging = new Kriging4d(2, 0, Semivariogram.Exponential, PointSelection.All))
            {
                kriging.SetDataPoint(0, 0, 0, 0, 10);
                kriging.SetDataPoint(1, 0, 0, 10, 20);
                kriging.Cache();
                Assert.Equal(20, kriging.CalculateSinglePoint(0, 0, 10), 6);
                // The two points are 10 apart along the third axis, so halfway both weigh the same
                // and the estimate is (10 + 20) / 2.
                Assert.Equal(15, kriging.CalculateSinglePoint(0, 0, 5), 6);
            }
        }

        [Fact]
        public void FreshIndexesAnswerParallelCallersAsOneThreadDoes()
        {
            // a 150 x 150 grid of unit squares, two triangles each, with z = x + y; each index is
            // first queried from 8 threads at once
            const int n = 150;
            var boxes = new List<Tuple<Vec3, Vec3, int>>();
            // 150 x 150 squares make 45 000 triangles; z = x + y is planar, so interpolation on
            // them is exact.
            var cache = new ElevationCache(0, n, 0, n);
            var kriging = new Kriging3d(n, 0, Semivariogram.Spherical, PointSelection.NearestPoints);
            for (int i = 0; i < n; i++)
            {
                // Kriging points sit at (i, 0) with value i, so each one returns its own x.
                kriging.SetDataPoint(i, i, 0, i);
                for (int j = 0; j < n; j++)
                {
                    boxes.Add(Tuple.Create(new Vec3(i, j, 0), new Vec3(i + 1, j + 1, 1), i * n + j));
                    cache.AddTriangle(new Vec3d(i, j, i + j), new Vec3d(i + 1, j, i + j + 1), new Vec3d(i + 1, j + 1, i + j + 2), 0);
                    cache.AddTriangle(new Vec3d(i, j, i + j), new Vec3d(i + 1, j + 1, i + j + 2), new Vec3d(i, j + 1, i + j + 1), 0);
                }
            }
            var tree = new RTree(boxes);
            int wrong = 0;
            Parallel.For(0, 640, new ParallelOptions { MaxDegreeOfParallelism = 8 }, k =>
            {
                // The offsets of 0.25 and 0.5 keep every query off a cell edge. For k = 20, x =
                // 20.25 and y = 140 % 149 + 0.5 = 140.5, giving box 20 * 150 + 140 = 3140.
                double x = k % 149 + 0.25, y = k * 7 % 149 + 0.5;
                // Interlocked keeps concurrent failures from losing counts.
                if (tree.BlockAt(new Vec3(x, y, 0.5)) != (int)x * n + (int)y) System.Threading.Interlocked.Increment(ref wrong);
                if (Math.Abs(cache.GetElevationAtPoint(x, y, 1e-6) - (x + y)) > 1e-9) System.Threading.Interlocked.Increment(ref wrong);
                if (Math.Abs(kriging.CalculateSinglePoint(Math.Floor(x), 0) - Math.Floor(x)) > 1e-9) System.Threading.Interlocked.Increment(ref wrong);
            });
            Assert.Equal(0, wrong);
        }

        [Fact]
        public void KrigingWithQuadraticDriftIsTheSameAtFarOffCoordinates()
        {
            // 25 points on a 5 x 5 grid, 10 apart, near the origin and moved to (512000, 6120000)
            double Value(int i) => 100 + 3 * (i % 5) + (i / 5) * (i / 5) + 7 * Math.Sin(i);
            double[] AtCentre(double dx, double dy, List<double> back)
            {
                using (var kriging = new Kriging3d(25, 2, Semivariogram.Spherical, PointSelection.All))
                {
                    // Point i sits at column i % 5 and row i / 5, 10 apart; for example, i = 13 is
                    // at (dx + 30, dy + 20).
                    for (int i = 0; i < 25; i++) kriging.SetDataPoint(i, dx + i % 5 * 10, dy + i / 5 * 10, Value(i));
                    kriging.Cache();
                    for (int i = 0; i < 25; i++) back.Add(kriging.CalculateSinglePoint(dx + i % 5 * 10, dy + i / 5 * 10));
                    // (20, 20) is data point 12, while (13, 27) falls between data points.
                    return new[] { kriging.CalculateSinglePoint(dx + 20, dy + 20), kriging.CalculateSinglePoint(dx + 13, dy + 27) };
                }
            }
            var near = new List<double>();
            var far = new List<double>();
            // The second layout is moved about six million units, and estimates are expected to
            // agree to 7 places, depending only on relative positions.
            double[] expected = AtCentre(0, 0, near), moved = AtCentre(512000, 6120000, far);
            Assert.Equal(expected[0], moved[0], 7);
            Assert.Equal(expected[1], moved[1], 7);
            for (int i = 0; i < 25; i++) Assert.Equal(Value(i), far[i], 7);
        }

        [Fact]
        public void DroppedCachesAreCollected()
        {
            GC.Collect();
            GC.WaitForPendingFinalizers();
            // Collecting and running finalizers first gives a settled baseline.
            long before = GC.GetTotalMemory(true);
            // 20 caches of 20 000 triangles, each some 20 MB while held, none disposed
            for (int k = 0; k < 20; k++) DropCache();
            GC.Collect();
            GC.WaitForPendingFinalizers();
            // About 20 MB is one cache's worth, against some 400 MB if all twenty stayed alive.
            Assert.InRange(GC.GetTotalMemory(true) - before, long.MinValue, 20_000_000);
        }

        /// <summary>
        /// Without inlining, the cache is only referenced from this frame and is unreachable once
        /// the method returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void DropCache()
        {
            var cache = new ElevationCache(0, 100, 0, 100);
            // Triangle i sits on cell (i % 100, i / 100) with z = (x - a) + 2(y - b), where (a, b)
            // is the cell's corner.
            for (int i = 0; i < 20000; i++) cache.AddTriangle(new Vec3d(i % 100, i / 100, 0), new Vec3d(i % 100 + 1, i / 100, 1), new Vec3d(i % 100, i / 100 + 1, 2), i);
            // In cell (0, 0) this gives 0.25 + 2 * 0.125 = 0.5.
            Assert.Equal(0.5, cache.GetElevationAtPoint(0.25, 0.125, 1e-6), 12);
        }
    }
}
