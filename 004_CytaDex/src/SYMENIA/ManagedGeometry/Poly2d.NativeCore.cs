using CytaDex;

namespace SYMENIA.ManagedGeometry
{
    /// <summary>
    /// The members of Poly2d that the native core supplied: the point list lives in a
    /// NativePolyData block, two components per point.
    /// </summary>
    public sealed unsafe partial class Poly2d
    {
        public Poly2d()
        {
            _data = (NativePolyData*)Module1.@new(24);
        }

        public void Add(double x, double y) => Module1.NativePolyData_insert(_data, _data->count, x, y);

        public void Insert(int index, double x, double y) => Module1.NativePolyData_insert(_data, index * 2, x, y);

        public double get_X(int index) => _data->data[index * 2];

        public double get_Y(int index) => _data->data[index * 2 + 1];
    }
}
