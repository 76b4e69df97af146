// Stand-in for the Triangle library's managed entry point (TriangleLibrary.Triangulate), written from its caller
// CalroTec/Algorithms/Triangulation/TriangleInterfacer.vb. The triangulation is CytaDex's (constrained
// Delaunay). Switches read: p (the segments are constraints; without c, what lies outside them and the
// holes are removed), c (keep the convex hull), q[angle] and a[area] (refine by adding points), Y (no points added).
// The others (z, B, Q, j, S, u) change nothing here: indexes are zero-based and nothing is printed.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using CytaDex;
using SYMENIA.CalroTec.Geometry;

public static class TriangleLibrary
{
    public class TriangulationResult
    {
        /// <summary>Flat x,y pairs.</summary>
        public List<double> points = new List<double>();
        /// <summary>Three point indexes per triangle.</summary>
        public List<int> triangles = new List<int>();
        /// <summary>Two point indexes per boundary or constraint segment.</summary>
        public List<int> segments = new List<int>();
        public string errorMessage = "";
    }

    public static TriangulationResult Triangulate(string switches, List<double> vertices, List<double> holes, List<int> segments,
        ref int messageId, ref int progress, ref int abort)
    {
        var result = new TriangulationResult();
        try
        {
            bool pslg = switches.Contains("p");
            bool keepHull = switches.Contains("c") || !pslg;
            bool noSteiner = switches.Contains("Y");
            var settings = new MesherSettings { Refine = false };
            double minAngle = SwitchValue(switches, 'q', 20.0);
            double maxArea = SwitchValue(switches, 'a', double.NaN);
            if (!noSteiner && (switches.Contains("q") || !double.IsNaN(maxArea)))
            {
                settings.Refine = true;
                settings.MinAngle = switches.Contains("q") ? minAngle : 0.0;
                // the edge of an equilateral triangle of the largest area allowed
                if (!double.IsNaN(maxArea) && maxArea > 0) settings.MaxEdgeLength = Math.Sqrt(4.0 * maxArea / Math.Sqrt(3.0));
            }

            var points = new List<Vec3>(vertices.Count / 2);
            for (int i = 0; i + 1 < vertices.Count; i += 2) points.Add(new Vec3(vertices[i], vertices[i + 1], 0.0));
            var seeds = new List<Vec2>();
            for (int i = 0; holes != null && i + 1 < holes.Count; i += 2) seeds.Add(new Vec2(holes[i], holes[i + 1]));
            if (abort != 0) return result;

            Triangulation tri = Triangulation.Run(points, pslg ? segments : null, seeds, settings, keepHull);
            foreach (Vec3 p in tri.Points) { result.points.Add(p.X); result.points.Add(p.Y); }
            result.triangles.AddRange(tri.Triangles);

            var edges = new HashSet<(int, int)>();
            if (pslg) foreach (var e in tri.ConstraintEdges) edges.Add(e.Item1 < e.Item2 ? e : (e.Item2, e.Item1));
            foreach (List<int> loop in tri.BoundaryLoops())
                for (int i = 0; i < loop.Count; i++)
                {
                    int a = loop[i], b = loop[(i + 1) % loop.Count];
                    edges.Add(a < b ? (a, b) : (b, a));
                }
            foreach (var (a, b) in edges) { result.segments.Add(a); result.segments.Add(b); }
            progress = 100;
        }
        catch (Exception ex)
        {
            result.errorMessage = ex.Message;
        }
        return result;
    }

    /// <summary>The number written right after the switch letter, or the default when none is.</summary>
    private static double SwitchValue(string switches, char letter, double fallback)
    {
        int i = switches.IndexOf(letter);
        if (i < 0) return fallback;
        int j = i + 1;
        while (j < switches.Length && (char.IsDigit(switches[j]) || switches[j] == '.' || switches[j] == ',')) j++;
        return j > i + 1 && double.TryParse(switches.Substring(i + 1, j - i - 1).Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out double v) ? v : fallback;
    }
}
