using System;

namespace SYMENIA.ManagedGeometry
{
	/// <summary>
	/// A 3D vector that is a class like Vec4d, so assigning it copies the reference. Use the copy
	/// constructor to get an independent value.
	/// </summary>
	public sealed class Vec3d
	{
		private double _x;
		private double _y;
		private double _z;

		public Vec3d(Vec3d v)
		{
			_x = v._x;
			_y = v._y;
			_z = v._z;
		}

		public Vec3d(double x, double y, double z)
		{
			_x = x;
			_y = y;
			_z = z;
		}

		public Vec3d()
		{
		}

		public static Vec3d operator +(Vec3d v1, Vec3d v2)
		{
			return new Vec3d(v1._x + v2._x, v1._y + v2._y, v1._z + v2._z);
		}

		public static Vec3d operator -(Vec3d v1, Vec3d v2)
		{
			return new Vec3d(v1._x - v2._x, v1._y - v2._y, v1._z - v2._z);
		}

		public static Vec3d operator *(Vec3d v1, double c)
		{
			return new Vec3d(v1._x * c, v1._y * c, v1._z * c);
		}

		public static Vec3d operator /(Vec3d v1, double c)
		{
			return new Vec3d(v1._x / c, v1._y / c, v1._z / c);
		}

		public double Dot(Vec3d other)
		{
			return _x * other._x + _y * other._y + _z * other._z;
		}

		public double LengthSquared()
		{
			return Dot(this);
		}

		public double Length()
		{
			return Math.Sqrt(Dot(this));
		}

		public double X
		{
			get { return _x; }
			set { _x = value; }
		}

		public double Y
		{
			get { return _y; }
			set { _y = value; }
		}

		public double Z
		{
			get { return _z; }
			set { _z = value; }
		}
	}
}
