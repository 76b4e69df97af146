/*
 * Unit tests that check the geometry types against hand-worked numbers. They cover vector
 * arithmetic, a 4x4 transform and its inverse, a plane through three points, polygon inside tests
 * and edges, polyline length, sampling and projection, crossings between polylines, mesh
 * concatenation and the clockwise-degree rotations. Each test builds its own values, so no state
 * is shared between them.
 */
using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;
using Xunit;

// Test classes run one at a time: run side by side, the Mono test host was seen to crash (SIGSEGV) now and then.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CytaDex.Tests
{
    public class GeometryTests
    {
        [Fact]
        public void VectorArithmeticAndMatrixInverse()
        {
            var a = new Vec3(1, 2, 3);
            var b = new Vec3(4, 5, 6);
            // 1*4 + 2*5 + 3*6 = 32.
            Assert.Equal(32, a.Dot(b));
            var c = a.Cross(b);
            Assert.Equal(new Vec3(-3, 6, -3), c);
            // b - a is (3, 3, 3), and taking away (3, 3, -1) leaves (0, 0, 4), whose length is 4.
            Assert.Equal(4, (b - a - new Vec3(3, 3, -1)).Length(), 12);
            Assert.Equal(new Vec3(2, 4, 6), 2 * a);
            // translate by (1,2,3) after scaling x by 2: the inverse takes the point back
            var m = new Mat4(2, 0, 0, 1, 0, 1, 0, 2, 0, 0, 1, 3, 0, 0, 0, 1);
            // The expected value reads the 16 values row by row, with the translation in the
            // fourth column: x goes to 2*1 + 1 = 3, y to 2 + 2 = 4 and z to 3 + 3 = 6.
            Vec3 moved = m * a;
            Assert.Equal(new Vec3(3, 4, 6), moved);
            Vec3 back = m.GetInverted() * moved;
            Assert.Equal(a.X, back.X, 12);
            Assert.Equal(a.Y, back.Y, 12);
            Assert.Equal(a.Z, back.Z, 12);
            // Applying m twice gives x = 2*(2*1 + 1) + 1 = 7, y = 2 + 4 = 6 and z = 3 + 6 = 9.
            Vec3 twice = (m * m) * a;
            Assert.Equal(new Vec3(7, 6, 9), twice);
        }

        [Fact]
        public void PlaneThroughThreePoints()
        {
            var p1 = new Vec3(0, 0, 5);
            var p2 = new Vec3(1, 0, 5);
            var p3 = new Vec3(0, 1, 5);
            var plane = new Plane(ref p1, ref p2, ref p3);
            // All three points have z = 5, so the plane is 0x + 0y + 1z - 5 = 0.
            Assert.Equal(new[] { 0.0, 0.0, 1.0, -5.0 }, new[] { plane.A, plane.B, plane.C, plane.D });
            var above = new Vec3(3, 4, 7);
            // z = 7 lies 2 above the plane z = 5.
            Assert.Equal(2, plane.DistanceToSigned(ref above), 12);
            Assert.Equal(5, plane.CalcZ(10, 10), 12);
        }

        [Fact]
        public void PolygonInsideTestsAndEdges()
        {
            // an L shape whose bounding-box centre (1.5, 1.5) lies outside it
            var l = new Poly2(new[] { new Vec2(0, 0), new Vec2(3, 0), new Vec2(3, 1), new Vec2(1, 1), new Vec2(1, 3), new Vec2(0, 3) });
            Assert.True(l.PointInside(0.5, 2.5));
            Assert.False(l.PointInside(new Vec2(1.5, 1.5)));
            // The sorted heights are 0, 0, 1, 1, 3, 3, and the first band tried is 1 to 3, so y =
            // 2. Only the edges at x = 0 and x = 1 cross that line, which gives the point (0.5,
            // 2).
            Assert.True(l.PointInside(l.FindAnInsidePoint()));
            IList<LineSegment2> edges = l.ToLineSegments();
            Assert.Equal(6, edges.Count);
            // The last edge wraps from the sixth point back to the first.
            Assert.Equal(new Vec2(0, 3), edges[5].StartPoint);
            Assert.Equal(new Vec2(0, 0), edges[5].EndPoint);
        }

        [Fact]
        public void PolylineLengthSamplingAndProjection()
        {
            var line = new Polyline2(new[] { new Vec2(0, 0), new Vec2(2.5, 0), new Vec2(2.5, 1) });
            Assert.Equal(3.5, line.Length(), 12);
            // The samples fall at distances 0, 1, 2 and 3. The last one is 0.5 up the vertical
            // segment, at (2.5, 0.5).
            List<Vec2> samples = line.IntervalPoints(1.0, false);
            Assert.Equal(new[] { 0.0, 1.0, 2.0, 2.5 }, samples.ConvertAll(p => Math.Round(p.X, 9)));
            Assert.Equal(0.5, Math.Round(samples[3].Y, 9));
            var slope = new Polyline2(new[] { new Vec2(0, 0), new Vec2(10, 5) });
            // 0 + (5 - 0) * 5 / 10 = 2.5. At x = 11 no segment spans the value, so the result is
            // NaN.
            Assert.Equal(2.5, slope.ProjectVertical(5), 12);
            Assert.True(double.IsNaN(slope.ProjectVertical(11)));
            var line3 = new Polyline3(new[] { new Vec3(0, 0, 0), new Vec3(0, 0, -4), new Vec3(3, 0, -4) });
            // The first segment is 4 long. The remaining 1 of the 3-long second segment gives f =
            // 1/3, so the point is (1, 0, -4).
            Assert.Equal(new Vec3(1, 0, -4), line3.PointAtDistance(5));
        }

        [Fact]
        public void CrossingPointsBetweenPolylines()
        {
            var flat = new Polyline2(new[] { new Vec2(0, 0), new Vec2(4, 0) });
            // crosses flat twice; its own segments meet only at their shared corner
            var zigzag = new Polyline2(new[] { new Vec2(1, -1), new Vec2(1, 1), new Vec2(3, -1) });
            var apart = new Polyline2(new[] { new Vec2(0, 5), new Vec2(4, 5) });
            Vec2[] hits = LineIntersection.FindIntersectionPoints(new[] { flat, zigzag, apart });
            // The zigzag meets flat at x = 1 and at the midpoint of (1, 1)-(3, -1), which is x =
            // 2. The line apart, at y = 5, adds no crossings.
            Assert.Equal(new[] { new Vec2(1, 0), new Vec2(2, 0) }, hits);
        }

        [Fact]
        public void IndicesEnumerateAndMeshConcat()
        {
            var a = new Mesh(new Points3(new[] { new Vec3(0, 0, 0), new Vec3(1, 0, 0), new Vec3(0, 1, 0) }), new Indices(new[] { 0, 1, 2 }));
            var b = new Mesh(a);
            a.Concat(b);
            // The copied triangle's indices are shifted by the three points already present.
            Assert.Equal(new[] { 0, 1, 2, 3, 4, 5 }, a.Inds);
            Assert.Equal(6, a.Points.Count);
        }

        [Fact]
        public void RotationsTakeDegreesClockwiseAsVector2dRotate()
        {
            // (1,0) turned -90 degrees about the origin, as the callers back-rotate by -RotationAngle
            Vec2 p = new Vec2(1, 0).GetRotated(new Vec2(0, 0), -90);
            // Here cos is 0 and sin is -1, so (1, 0) goes to (0, 1). Checking to 12 digits absorbs
            // the tiny cosine remainder.
            Assert.Equal(0, p.X, 12);
            Assert.Equal(1, p.Y, 12);
            Vec3 q = new Vec3(3, 2, 7).GetRotatedZ(new Vec2(2, 2), -90);
            // The offset (1, 0) from (2, 2) turns to (0, 1), which gives (2, 3) while Z stays 7.
            Assert.Equal(2, q.X, 12);
            Assert.Equal(3, q.Y, 12);
            Assert.Equal(7, q.Z);
        }
    }
}
