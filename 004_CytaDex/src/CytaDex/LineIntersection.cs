/*
 * Finds crossings by testing every unordered pair of polylines, each segment of the first against
 * each segment of the second. A point is kept only when an equal one is not already in the result,
 * so the output follows the order in which the points were found.
 */
using System.Collections.Generic;
using System.Linq;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// Crossing points between polylines. Only segments of different polylines are tested, so a
    /// polyline of two points stands for a single segment.
    /// </summary>
    public static class LineIntersection
    {
        public static Vec2[] FindIntersectionPoints(IEnumerable<Polyline2> polylines)
        {
            List<Polyline2> lines = polylines.Where(l => l != null).ToList();
            List<Vec2> result = new List<Vec2>();
            for (int a = 0; a < lines.Count; a++)
            {
                // Starting at a + 1 tests each pair once and never tests a polyline against
                // itself.
                for (int b = a + 1; b < lines.Count; b++)
                {
                    // The bound i + 1 < Count means a polyline with fewer than two points gives no
                    // segment.
                    for (int i = 0; i + 1 < lines[a].Count; i++)
                    {
                        LineSegment2 segA = new LineSegment2(lines[a][i], lines[a][i + 1]);
                        for (int j = 0; j + 1 < lines[b].Count; j++)
                        {
                            LineSegment2 segB = new LineSegment2(lines[b][j], lines[b][j + 1]);
                            Vec2 point = default(Vec2);
                            bool isEndPoint = false;
                            if (segA.IntersectsWithSegment(ref segB, ref point, ref isEndPoint, 1e-9) && !result.Contains(point))
                            {
                                result.Add(point);
                            }
                        }
                    }
                }
            }
            return result.ToArray();
        }
    }
}
