using CytaDex;

namespace SYMENIA.ManagedGeometry
{
    /// <summary>
    /// The members of Poly4d that the native core supplied: the point list lives in a
    /// NativePolyData block, four components per point.
    /// </summary>
    public sealed unsafe partial class Poly4d
    {
        public Poly4d()
        {
            _data = (NativePolyData*)Module1.@new(24);
        }

        public void Add(double x, double y, double z, double w) => Module1.NativePolyData_insert(_data, _data->count, x, y, z, w);

        public void Insert(int index, double x, double y, double z, double w) => Module1.NativePolyData_insert(_data, index * 4, x, y, z, w);

        public double get_X(int index) => _data->data[index * 4];

        public double get_Y(int index) => _data->data[index * 4 + 1];

        public double get_Z(int index) => _data->data[index * 4 + 2];

        public double get_W(int index) => _data->data[index * 4 + 3];

    }
}
