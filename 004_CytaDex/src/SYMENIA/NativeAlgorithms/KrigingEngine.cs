/*
 * Estimates a value at a query position from scattered data by kriging, with one engine serving
 * positions of two or three coordinates. Callers fill the data with SetDataPoint and may build the
 * spatial index early with Cache. CalculateSinglePoint then selects data points, scales the
 * variogram from their values, builds the kriging system and solves it with Solve, and blends the
 * selected values by the resulting weights. Kriging3d and Kriging4d reach their engine through the
 * handle in their native block, and the Module1 functions create, cache and release it.
 */
using System;
using System.Collections.Generic;
using SYMENIA.NativeAlgorithms;

namespace SYMENIA.NativeAlgorithms
{
    /// <summary>
    /// ConstructKriging3d and ConstructKriging4d cast the native blocks' nested enums to this one
    /// by value, so all three must keep the same members in the same order.
    /// </summary>
    public enum Semivariogram
    {
        Spherical,
        Exponential,
        Gaussian,
        Wave,
        Quadratic,
        Circular,
        PowerLog
    }

    /// <summary>
    /// Also cast by value from the native blocks' PointSelection enums, so its member order must
    /// match theirs.
    /// </summary>
    public enum PointSelection
    {
        All,
        NearestPoints,
        Octant,
        RadiusSearch
    }

    /// <summary>
    /// Kriging of scattered values in 2 (x, y) or 3 (x, y, z) dimensions, the maths of 003's
    /// Krigingd.CalculateSinglePoint: the partial sill is the variance of the selected values
    /// times Sill, the nugget that variance times Nugget, the range Range times the distance from
    /// the nearest to the farthest selected point; a drift of order 0 to 2 in the coordinates;
    /// negative weights lifted and renormalised; a singular system gives the mean.
    /// </summary>
    internal sealed class KrigingEngine
    {
        /// <summary>
        /// 2 for Kriging3d (x, y) and 3 for Kriging4d (x, y, z). Every distance, drift term and
        /// index uses only this many coordinates of a position.
        /// </summary>
        private readonly int _dims;
        private readonly int _driftOrder;
        private readonly Semivariogram _variogram;
        private readonly PointSelection _selection;
        /// <summary>
        /// Indexed by data point. Entries never set stay null, and Cache and the All and radius
        /// selections skip them.
        /// </summary>
        private readonly double[][] _points;
        private readonly double[] _values;
        /// <summary>
        /// Null until Cache runs, and null again after each SetDataPoint; Select rebuilds it when
        /// needed.
        /// </summary>
        private volatile CytaDex.KdIndex _index;
        // the lowest data coordinates, taken off before the drift terms are formed (as Krigingd
        // removes large offsets), so far-off coordinates keep their precision
        private double[] _origin;

        public int NumNearestPoints = 8;
        public double Range = 1.0;
        public double Sill = 1.0;
        /// <summary>
        /// Sill and Nugget are fractions of the selected values' variance, not absolute values: a
        /// variance of 4 with Sill 1 and Nugget 0 gives c1 = 4 and c0 = 0.
        /// </summary>
        public double Nugget = 0.0;
        public double PointsRadius = 1.0;
        /// <summary>
        /// Multiplies only the third coordinate difference in the radius search, so it has effect
        /// only with three dimensions.
        /// </summary>
        public double PointsRadiusElevScale = 1.0;
        /// <summary>
        /// Used only by the PowerLog variogram, which ignores the sill and the range.
        /// </summary>
        public double PowerSlope = 1.0;
        public double PowerExponent = 1.0;

        public KrigingEngine(int dims, int numPoints, int driftOrder, Semivariogram variogram, PointSelection selection)
        {
            _dims = dims;
            // Clamped to 0..2, so 5 becomes 2 and -1 becomes 0.
            _driftOrder = Math.Max(0, Math.Min(2, driftOrder));
            _variogram = variogram;
            _selection = selection;
            _points = new double[numPoints][];
            _values = new double[numPoints];
        }

        public void SetDataPoint(int index, double[] position, double value)
        {
            // The caller's array is stored by reference, so changing it later moves the point
            // without clearing the index.
            _points[index] = position;
            _values[index] = value;
            // Any change makes the index stale, and the next Select rebuilds it through Cache.
            _index = null;
        }

        /// <summary>
        /// Builds the point index for the nearest, octant and radius selections, published
        /// only once built, for callers on other threads.
        /// </summary>
        public void Cache()
        {
            var index = new CytaDex.KdIndex(_dims);
            var origin = new double[_dims];
            // Seeded with MaxValue so the first set point replaces each entry. With no set points
            // the origin stays at MaxValue, but CalculateSinglePoint returns NaN before any drift
            // term is formed.
            for (int d = 0; d < _dims; d++) origin[d] = double.MaxValue;
            for (int i = 0; i < _points.Length; i++)
            {
                if (_points[i] == null) continue;
                index.Insert(_points[i], i);
                for (int d = 0; d < _dims; d++) origin[d] = Math.Min(origin[d], _points[i][d]);
            }
            // The origin is assigned before the volatile index is published, so a thread that sees
            // the new index also sees the origin that Term depends on.
            _origin = origin;
            _index = index;
        }

        private double Distance(double[] a, double[] b)
        {
            double sum = 0.0;
            for (int d = 0; d < _dims; d++) sum += (a[d] - b[d]) * (a[d] - b[d]);
            return Math.Sqrt(sum);
        }

        /// <summary>
        /// h is the separation, c0 the nugget, c1 the partial sill and a the range. For the default
        /// spherical case, h = a/2 gives c0 + c1 * 0.25 * 2.75 = c0 + 0.6875 c1, and any h past a
        /// gives the full c0 + c1.
        /// </summary>
        public double Variogram(double h, double c0, double c1, double a)
        {
            switch (_variogram)
            {
                case Semivariogram.Exponential:
                    return c0 + c1 * (1.0 - Math.Exp(-h / a));
                case Semivariogram.Gaussian:
                    return c0 + c1 * (1.0 - Math.Exp(-Math.Pow(h / a, 2)));
                case Semivariogram.Wave:
                    // At h = 0 the sin(x)/x term would be 0/0, so the nugget alone is returned.
                    return h == 0.0 ? c0 : c0 + c1 * (1.0 - Math.Sin(h / a) / (h / a));
                case Semivariogram.Quadratic:
                    {
                        double r = Math.Pow(h / a, 2);
                        return c0 + c1 * (r / (1.0 + r));
                    }
                case Semivariogram.Circular:
                    {
                        // Past the range, r would exceed 1 and Acos and Sqrt would give NaN, so
                        // the full sill is returned instead.
                        if (h > a) return c0 + c1;
                        double r = h / a;
                        return c0 + c1 * (1.0 - 2 / Math.PI * Math.Acos(r) + 2 / Math.PI * r * Math.Sqrt(1 - r * r));
                    }
                case Semivariogram.PowerLog:
                    return c0 + PowerSlope * Math.Pow(h, PowerExponent);
                default:
                    return h > a ? c0 + c1 : c0 + c1 * (h / (2 * a)) * (3 - h * h / (a * a));
            }
        }

        /// <summary>
        /// The data points used for p, nearest first.
        /// </summary>
        private List<int> Select(double[] p)
        {
            // Runs for every selection, not only the indexed ones, because Cache also sets the
            // origin that the drift terms subtract.
            if (_index == null) Cache();
            var all = new List<int>();
            switch (_selection)
            {
                case PointSelection.All:
                    for (int i = 0; i < _points.Length; i++) if (_points[i] != null) all.Add(i);
                    all.Sort((a, b) => Distance(_points[a], p).CompareTo(Distance(_points[b], p)));
                    return all;
                case PointSelection.RadiusSearch:
                    {
                        // Z differences are scaled by PointsRadiusElevScale for the search.
                        var found = new List<int>();
                        for (int i = 0; i < _points.Length; i++)
                        {
                            if (_points[i] == null) continue;
                            double sum = 0.0;
                            for (int d = 0; d < _dims; d++)
                            {
                                // Only the third coordinate is scaled: with PointsRadiusElevScale
                                // 2, a point 1 unit higher counts as 2 units away.
                                double delta = (_points[i][d] - p[d]) * (d == 2 ? PointsRadiusElevScale : 1.0);
                                sum += delta * delta;
                            }
                            if (sum <= PointsRadius * PointsRadius) found.Add(i);
                        }
                        // The sort uses the unscaled Distance, so with a scale other than 1 the
                        // order can differ from the search metric.
                        found.Sort((a, b) => Distance(_points[a], p).CompareTo(Distance(_points[b], p)));
                        // When the radius catches nothing, the single nearest point is used, so
                        // the result still holds a point whenever the index has one.
                        if (found.Count == 0) found.AddRange(Nearest(p, 1));
                        return found;
                    }
                // NumNearestPoints 12 gives 8 * 1 = 8 points, 20 gives 16, and any value under 8
                // still gives 8.
                case PointSelection.Octant:
                    // As in Krigingd: 8 * (n / 8) nearest points are searched and sorted by
                    // octant, and the points left over once every octant is full are kept as
                    // well, so all searched points are used.
                    return Nearest(p, 8 * Math.Max(1, NumNearestPoints / 8));
                default:
                    // A NumNearestPoints of zero or below still asks for one point.
                    return Nearest(p, Math.Max(1, NumNearestPoints));
            }
        }

        /// <summary>
        /// KNearest returns index nodes. The list is reversed, and each node is mapped back to its
        /// data point index through Item.
        /// </summary>
        private List<int> Nearest(double[] p, int k)
        {
            List<int> nodes = _index.KNearest(p, k);
            nodes.Reverse();
            return nodes.ConvertAll(_index.Item);
        }

        /// <summary>
        /// p is not read: the terms depend only on the dimension count and the drift order. Each
        /// term lists the coordinate indices it multiplies, stored as doubles. In 2D, order 1 gives
        /// x and y, and order 2 adds xx, xy and yy for five terms in all. In 3D, order 2 gives
        /// nine.
        /// </summary>
        private List<double[]> DriftTerms(double[] p)
        {
            // every monomial of degree 1..order in the coordinates
            var terms = new List<double[]>();
            if (_driftOrder >= 1)
            {
                for (int d = 0; d < _dims; d++) terms.Add(new[] { (double)d });
            }
            if (_driftOrder >= 2)
            {
                for (int d = 0; d < _dims; d++)
                    for (int e = d; e < _dims; e++) terms.Add(new[] { (double)d, e });
            }
            return terms;
        }

        private double Term(double[] term, double[] p)
        {
            double v = 1.0;
            // Each coordinate is taken relative to _origin, so products such as x*y stay small for
            // data far from zero.
            foreach (double d in term) v *= p[(int)d] - _origin[(int)d];
            return v;
        }

        public double CalculateSinglePoint(double[] p)
        {
            List<int> sel = Select(p);
            int n = sel.Count;
            // No set data point was selected.
            if (n == 0) return double.NaN;
            double mean = 0.0;
            foreach (int i in sel) mean += _values[i];
            mean /= n;
            double variance = 0.0;
            foreach (int i in sel) variance += (_values[i] - mean) * (_values[i] - mean);
            // Population variance, divided by n: values 1 and 3 give mean 2 and variance 1.
            variance /= n;
            double c1 = variance * Sill;
            double c0 = variance * Nugget;
            // sel runs nearest first, so this is Range times the distance between the nearest and
            // the farthest selected data points. It is measured between data points, not to p.
            double a = Range * Distance(_points[sel[0]], _points[sel[n - 1]]);
            // A single selected point is returned as it is. If the selected points coincide or
            // Range is not positive, a is set to 1 so the variogram never divides by zero.
            if (n == 1 || a <= 0.0)
            {
                if (n == 1) return _values[sel[0]];
                a = 1.0;
            }
            List<double[]> terms = DriftTerms(p);
            // The system has n point rows, one unbiasedness row of ones, and one row per drift
            // term. Eight points in 2D with order 1 give an 11 by 11 system.
            int size = n + 1 + terms.Count;
            var v = new double[size, size];
            var w = new double[size];
            for (int i = 0; i < n; i++)
            {
                w[i] = Variogram(Distance(_points[sel[i]], p), c0, c1, a);
                for (int j = 0; j < n; j++)
                {
                    // The diagonal is 0 rather than Variogram(0), which would give the nugget c0.
                    v[i, j] = i == j ? 0.0 : Variogram(Distance(_points[sel[i]], _points[sel[j]]), c0, c1, a);
                }
                v[i, n] = 1.0;
                v[n, i] = 1.0;
                for (int t = 0; t < terms.Count; t++)
                {
                    v[i, n + 1 + t] = Term(terms[t], _points[sel[i]]);
                    v[n + 1 + t, i] = v[i, n + 1 + t];
                }
            }
            w[n] = 1.0;
            for (int t = 0; t < terms.Count; t++) w[n + 1 + t] = Term(terms[t], p);
            // Solve overwrites w with the weights, and the entries past n are not used afterwards.
            // With no drift and all selected values equal, every variogram is 0 and the point rows
            // are identical. Solve then fails, and the mean, which is that common value, is
            // returned.
            if (!Solve(v, w)) return mean;
            double lift = 0.0;
            // lift is the size of the most negative weight, or 0 when none is negative. Weights
            // 1.2 and -0.2 become 1.4 and 0, and dividing by their sum of 1.4 gives 1 and 0.
            for (int k = 0; k < n; k++) if (-w[k] > lift) lift = -w[k];
            double s = 0.0;
            for (int k = 0; k < n; k++)
            {
                w[k] += lift;
                s += w[k];
            }
            double sum = 0.0;
            // Dividing by s makes the weights sum to 1 again after the lift. With no negative
            // weight, s is already 1 from the unbiasedness row, up to rounding.
            for (int k = 0; k < n; k++) sum += w[k] / s * _values[sel[k]];
            return sum;
        }

        /// <summary>
        /// Gaussian elimination with partial pivoting; b becomes the solution. False when singular.
        /// </summary>
        internal static bool Solve(double[,] m, double[] b)
        {
            // m must be size by size, and both m and b are changed in place.
            int size = b.Length;
            for (int col = 0; col < size; col++)
            {
                int pivot = col;
                for (int r = col + 1; r < size; r++) if (Math.Abs(m[r, col]) > Math.Abs(m[pivot, col])) pivot = r;
                // The 1e-14 threshold is absolute: a column whose largest remaining entry is below
                // it counts as singular, whatever the scale of the matrix.
                if (Math.Abs(m[pivot, col]) < 1e-14) return false;
                if (pivot != col)
                {
                    for (int k = 0; k < size; k++)
                    {
                        double t = m[col, k]; m[col, k] = m[pivot, k]; m[pivot, k] = t;
                    }
                    double tb = b[col]; b[col] = b[pivot]; b[pivot] = tb;
                }
                for (int r = col + 1; r < size; r++)
                {
                    double f = m[r, col] / m[col, col];
                    if (f == 0.0) continue;
                    for (int k = col; k < size; k++) m[r, k] -= f * m[col, k];
                    b[r] -= f * b[col];
                }
            }
            // Back substitution starts from the last row. Every diagonal entry is nonzero, because
            // each pivot passed the threshold.
            for (int r = size - 1; r >= 0; r--)
            {
                double sum = b[r];
                for (int k = r + 1; k < size; k++) sum -= m[r, k] * b[k];
                b[r] = sum / m[r, r];
            }
            return true;
        }
    }

    /// <summary>
    /// Native block of Kriging3d: a handle to its KrigingEngine.
    /// </summary>
    public struct KrigingNative3d
    {
        /// <summary>
        /// Holds the engine that ConstructKriging3d attaches, which works with two coordinates.
        /// </summary>
        public IntPtr engine;

        /// <summary>
        /// Same members in the same order as the outer Semivariogram, to which the construct
        /// functions cast by value.
        /// </summary>
        public enum Semivariogram { Spherical, Exponential, Gaussian, Wave, Quadratic, Circular, PowerLog }

        public enum PointSelection { All, NearestPoints, Octant, RadiusSearch }
    }

    /// <summary>
    /// Native block of Kriging4d: a handle to its KrigingEngine.
    /// </summary>
    public struct KrigingNative4d
    {
        public IntPtr engine;

        public enum Semivariogram { Spherical, Exponential, Gaussian, Wave, Quadratic, Circular, PowerLog }

        public enum PointSelection { All, NearestPoints, Octant, RadiusSearch }
    }

    public partial class Kriging3d
    {
        /// <summary>
        /// The properties below each forward to the field of the same name on this attached engine.
        /// </summary>
        private unsafe KrigingEngine Engine => (KrigingEngine)Module1.Attached(_kriging, this);

        public int NumNearestPoints { get => Engine.NumNearestPoints; set => Engine.NumNearestPoints = value; }
        public double Range { get => Engine.Range; set => Engine.Range = value; }
        public double Sill { get => Engine.Sill; set => Engine.Sill = value; }
        public double Nugget { get => Engine.Nugget; set => Engine.Nugget = value; }
        public double PointsRadius { get => Engine.PointsRadius; set => Engine.PointsRadius = value; }
        public double PointsRadiusElevScale { get => Engine.PointsRadiusElevScale; set => Engine.PointsRadiusElevScale = value; }
        public double PowerSlope { get => Engine.PowerSlope; set => Engine.PowerSlope = value; }
        public double PowerExponent { get => Engine.PowerExponent; set => Engine.PowerExponent = value; }

        /// <summary>
        /// index must be below the numPoints given at construction, or the engine's arrays throw.
        /// </summary>
        public void SetDataPoint(int index, double x, double y, double value)
        {
            Engine.SetDataPoint(index, new[] { x, y }, value);
        }

        public double CalculateSinglePoint(double x, double y)
        {
            return Engine.CalculateSinglePoint(new[] { x, y });
        }
    }

    public partial class Kriging4d
    {
        private unsafe KrigingEngine Engine => (KrigingEngine)Module1.Attached(_kriging, this);

        public int NumNearestPoints { get => Engine.NumNearestPoints; set => Engine.NumNearestPoints = value; }
        public double Range { get => Engine.Range; set => Engine.Range = value; }
        public double Sill { get => Engine.Sill; set => Engine.Sill = value; }
        public double Nugget { get => Engine.Nugget; set => Engine.Nugget = value; }
        public double PointsRadius { get => Engine.PointsRadius; set => Engine.PointsRadius = value; }
        public double PointsRadiusElevScale { get => Engine.PointsRadiusElevScale; set => Engine.PointsRadiusElevScale = value; }
        public double PowerSlope { get => Engine.PowerSlope; set => Engine.PowerSlope = value; }
        public double PowerExponent { get => Engine.PowerExponent; set => Engine.PowerExponent = value; }

        /// <summary>
        /// z is the coordinate that PointsRadiusElevScale scales in a radius search.
        /// </summary>
        public void SetDataPoint(int index, double x, double y, double z, double value)
        {
            Engine.SetDataPoint(index, new[] { x, y, z }, value);
        }

        public double CalculateSinglePoint(double x, double y, double z)
        {
            return Engine.CalculateSinglePoint(new[] { x, y, z });
        }
    }
}

internal partial class Module1
{
    static internal unsafe KrigingNative3d* ConstructKriging3d(KrigingNative3d* p, int numPoints, int driftOrder, KrigingNative3d.Semivariogram semivariogram, KrigingNative3d.PointSelection pointSelection)
    {
        // Kriging3d positions have two coordinates, x and y.
        return Attach(p, new KrigingEngine(2, numPoints, driftOrder, (Semivariogram)semivariogram, (PointSelection)pointSelection));
    }

    static internal unsafe KrigingNative4d* ConstructKriging4d(KrigingNative4d* p, int numPoints, int driftOrder, KrigingNative4d.Semivariogram semivariogram, KrigingNative4d.PointSelection pointSelection)
    {
        // Kriging4d positions have three coordinates: x, y and z.
        return Attach(p, new KrigingEngine(3, numPoints, driftOrder, (Semivariogram)semivariogram, (PointSelection)pointSelection));
    }

    static internal unsafe void UninitKriging3d(KrigingNative3d* p) => Detach(p);

    static internal unsafe void UninitKriging4d(KrigingNative4d* p) => Detach(p);

    /// <summary>
    /// Builds the index and origin ahead of the first estimate; without this call, the first
    /// CalculateSinglePoint builds them.
    /// </summary>
    static internal unsafe void CacheKriging3d(KrigingNative3d* p) => ((KrigingEngine)Attached(p)).Cache();

    static internal unsafe void CacheKriging4d(KrigingNative4d* p) => ((KrigingEngine)Attached(p)).Cache();
}
