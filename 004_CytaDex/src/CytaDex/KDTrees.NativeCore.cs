using System.Collections.Generic;

namespace CytaDex
{
    /// <summary>
    /// Points in plan, each with an integer id; the ids are what queries give back.
    /// </summary>
    public partial class IntegerKDTree2D
    {
        public IntegerKDTree2D()
        {
            _tree = new KdIndex(2);
        }

        public int Count => _tree.Count;

        /// <summary>
        /// False, and nothing added, when a point stands at exactly this position already.
        /// </summary>
        public bool InsertNode(double x, double y, int id)
        {
            return _tree.Insert(new[] { x, y }, id) >= 0;
        }

        /// <summary>
        /// The nearest point and its id; false when the tree is empty.
        /// </summary>
        public bool FindNearest(double x, double y, ref double nearestX, ref double nearestY, ref int id)
        {
            int n = _tree.Nearest(new[] { x, y });
            if (n < 0) return false;
            nearestX = _tree.Coord(n, 0);
            nearestY = _tree.Coord(n, 1);
            id = _tree.Item(n);
            return true;
        }

        /// <summary>
        /// The ids of up to k nearest points, farthest first.
        /// </summary>
        public List<int> FindKNearest(double x, double y, int k)
        {
            return _tree.KNearest(new[] { x, y }, k).ConvertAll(_tree.Item);
        }

        public List<int> GetPointsInBoundingBox(double minX, double maxX, double minY, double maxY)
        {
            return _tree.InBox(new[] { minX, minY }, new[] { maxX, maxY }).ConvertAll(_tree.Item);
        }

        public List<int> GetPointsInRadius(double x, double y, double radius)
        {
            return _tree.InRadiusSq(new[] { x, y }, radius * radius, true).ConvertAll(_tree.Item);
        }

        private void DisposeUnmanaged()
        {
        }
    }

    /// <summary>
    /// Points in space, each with an integer id.
    /// </summary>
    public partial class IntegerKDTree3D
    {
        public IntegerKDTree3D()
        {
            _tree = new KdIndex(3);
        }

        public int Count => _tree.Count;

        public bool InsertNode(double x, double y, double z, int id)
        {
            return _tree.Insert(new[] { x, y, z }, id) >= 0;
        }

        public bool FindNearest(double x, double y, double z, ref double nearestX, ref double nearestY, ref double nearestZ, ref int id)
        {
            int n = _tree.Nearest(new[] { x, y, z });
            if (n < 0) return false;
            nearestX = _tree.Coord(n, 0);
            nearestY = _tree.Coord(n, 1);
            nearestZ = _tree.Coord(n, 2);
            id = _tree.Item(n);
            return true;
        }

        public List<int> FindKNearest(double x, double y, double z, int k)
        {
            return _tree.KNearest(new[] { x, y, z }, k).ConvertAll(_tree.Item);
        }

        public List<int> GetPointsInBoundingBox(double minX, double maxX, double minY, double maxY, double minZ, double maxZ)
        {
            return _tree.InBox(new[] { minX, minY, minZ }, new[] { maxX, maxY, maxZ }).ConvertAll(_tree.Item);
        }

        public List<int> GetPointsInRadius(double x, double y, double z, double radius)
        {
            return _tree.InRadiusSq(new[] { x, y, z }, radius * radius, true).ConvertAll(_tree.Item);
        }

        private void DisposeUnmanaged()
        {
        }
    }

    /// <summary>
    /// Points in plan, each carrying a value (an elevation, a measurement).
    /// </summary>
    public partial class DoubleKDTree2D
    {
        private readonly List<double> _values = new List<double>();

        public DoubleKDTree2D()
        {
            _tree = new KdIndex(2);
        }

        public int Count => _tree.Count;

        public bool InsertNode(double x, double y, double value)
        {
            if (_tree.Insert(new[] { x, y }, _values.Count) < 0) return false;
            _values.Add(value);
            return true;
        }

        public bool FindNearest(double x, double y, ref double nearestX, ref double nearestY, ref double value)
        {
            int n = _tree.Nearest(new[] { x, y });
            if (n < 0) return false;
            nearestX = _tree.Coord(n, 0);
            nearestY = _tree.Coord(n, 1);
            value = _values[_tree.Item(n)];
            return true;
        }

        /// <summary>
        /// Up to k nearest points as flat x, y, value triples, farthest first.
        /// </summary>
        public List<double> FindKNearest(double x, double y, int k)
        {
            var result = new List<double>();
            foreach (int n in _tree.KNearest(new[] { x, y }, k))
            {
                result.Add(_tree.Coord(n, 0));
                result.Add(_tree.Coord(n, 1));
                result.Add(_values[_tree.Item(n)]);
            }
            return result;
        }

        /// <summary>
        /// The mean value of the k nearest points; false, with average unchanged, when empty.
        /// </summary>
        public bool FindKNearestAverage(double x, double y, int k, ref double average)
        {
            List<int> found = _tree.KNearest(new[] { x, y }, k);
            if (found.Count == 0) return false;
            double sum = 0.0;
            foreach (int n in found) sum += _values[_tree.Item(n)];
            average = sum / found.Count;
            return true;
        }

        private void DisposeUnmanaged()
        {
        }
    }

    /// <summary>
    /// Points in space, each carrying a value.
    /// </summary>
    public partial class DoubleKDTree3D
    {
        private readonly List<double> _values = new List<double>();

        public DoubleKDTree3D()
        {
            _tree = new KdIndex(3);
        }

        public int Count => _tree.Count;

        public bool InsertNode(double x, double y, double z, double value)
        {
            if (_tree.Insert(new[] { x, y, z }, _values.Count) < 0) return false;
            _values.Add(value);
            return true;
        }

        public bool FindNearest(double x, double y, double z, ref double nearestX, ref double nearestY, ref double nearestZ, ref double value)
        {
            int n = _tree.Nearest(new[] { x, y, z });
            if (n < 0) return false;
            nearestX = _tree.Coord(n, 0);
            nearestY = _tree.Coord(n, 1);
            nearestZ = _tree.Coord(n, 2);
            value = _values[_tree.Item(n)];
            return true;
        }

        /// <summary>
        /// Up to k nearest points as flat x, y, z, value quadruples, farthest first.
        /// </summary>
        public List<double> FindKNearest(double x, double y, double z, int k)
        {
            var result = new List<double>();
            foreach (int n in _tree.KNearest(new[] { x, y, z }, k))
            {
                result.Add(_tree.Coord(n, 0));
                result.Add(_tree.Coord(n, 1));
                result.Add(_tree.Coord(n, 2));
                result.Add(_values[_tree.Item(n)]);
            }
            return result;
        }

        public bool FindKNearestAverage(double x, double y, double z, int k, ref double average)
        {
            List<int> found = _tree.KNearest(new[] { x, y, z }, k);
            if (found.Count == 0) return false;
            double sum = 0.0;
            foreach (int n in found) sum += _values[_tree.Item(n)];
            average = sum / found.Count;
            return true;
        }

        private void DisposeUnmanaged()
        {
        }
    }
}
