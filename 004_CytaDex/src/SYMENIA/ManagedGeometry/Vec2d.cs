using System;

namespace SYMENIA.ManagedGeometry
{
	/// <summary>
	/// A 2D vector that is a class like Vec4d, so assigning it copies the reference. Use the copy
	/// constructor to get an independent value.
	/// </summary>
	public sealed class Vec2d
	{
		private double _x;
		private double _y;

		public Vec2d(Vec2d v)
		{
			_x = v._x;
			_y = v._y;
		}

		public Vec2d(double x, double y)
		{
			_x = x;
			_y = y;
		}

		public Vec2d()
		{
		}

		public static Vec2d operator +(Vec2d v1, Vec2d v2)
		{
			return new Vec2d(v1._x + v2._x, v1._y + v2._y);
		}

		public static Vec2d operator -(Vec2d v1, Vec2d v2)
		{
			return new Vec2d(v1._x - v2._x, v1._y - v2._y);
		}

		public static Vec2d operator *(Vec2d v1, double c)
		{
			return new Vec2d(v1._x * c, v1._y * c);
		}

		public static Vec2d operator /(Vec2d v1, double c)
		{
			return new Vec2d(v1._x / c, v1._y / c);
		}

		public double Dot(Vec2d other)
		{
			return _x * other._x + _y * other._y;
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
	}
}
