/*
 * Holds a mutable four-component double vector as a reference type, with operators that each
 * return a new instance and leave their operands unchanged. Multiplication and division by another
 * Vec4d work component by component, not as a dot product, and Dot, LengthSquared and Length give
 * the scalar measures. S, T, U and V read and write the same fields as X, Y, Z and W. ToNative
 * copies the four values into native memory supplied by the caller, through Module1.SetValues.
 */
using System;
using CytaDex;

namespace SYMENIA.ManagedGeometry
{
	public sealed class Vec4d
	{
		private double _x;
		private double _y;
		private double _z;
		private double _w;


		public Vec4d(Vec4d v)
		{
			_x = v._x;
			_y = v._y;
			_z = v._z;
			_w = v._w;
		}
	
		public Vec4d(double x, double y, double z, double w)
		{
			_x = x;
			_y = y;
			_z = z;
			_w = w;
		}

		public Vec4d()
		{
			_x = 0d;
			_y = 0d;
			_z = 0d;
			_w = 0d;
		}

		public static Vec4d operator -(Vec4d v1, Vec4d v2)
		{
			return new Vec4d(
				v1._x - v2._x,
				v1._y - v2._y,
				v1._z - v2._z,
				v1._w - v2._w
				);
		}

		public static Vec4d operator-(Vec4d v)
		{
			return new Vec4d(
				-v._x,
				-v._y,
				-v._z,
				-v._w
				);
		}

		public static Vec4d operator+(Vec4d v1, Vec4d v2)
		{
			return new Vec4d(
				v2._x + v1._x,
				v2._y + v1._y,
				v2._z + v1._z,
				v2._w + v1._w
				);
		}

		public static Vec4d operator*(Vec4d v1, double c)
		{
	 		return new Vec4d(
				v1._x * c,
				v1._y * c,
				v1._z * c,
				v1._w * c
				);
		}

		/// <summary>
		/// Example: (1,2,3,4) * (2,2,2,2) gives (2,4,6,8).
		/// </summary>
		public static Vec4d operator*(Vec4d v1, Vec4d v2)
		{
			return new Vec4d(
				v2._x * v1._x,
				v2._y * v1._y,
				v2._z * v1._z,
				v2._w * v1._w
				);
		}

		public static Vec4d operator/(Vec4d v1, double c)
		{
	 		return new Vec4d(
				v1._x / c,
				v1._y / c,
				v1._z / c,
				v1._w / c
				);
		}

		/// <summary>
		/// A zero component in v2 follows double rules and gives infinity or NaN instead of
		/// throwing.
		/// </summary>
		public static Vec4d operator/(Vec4d v1, Vec4d v2)
		{
			return new Vec4d(
				v1._x / v2._x,
				v1._y / v2._y,
				v1._z / v2._z,
				v1._w / v2._w
				);
		}

		public double Dot(Vec4d other)
		{
			return _x * other._x + _y * other._y + _z * other._z + _w * other._w;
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

		public double W
		{
			get { return _w; }
			set { _w = value; }
		}


		/// <summary>
		/// Uses the same backing field as X, so writing S also changes X.
		/// </summary>
		public double S
		{
			get { return _x; }
			set { _x = value; }
		} 
		
		public double T
		{
			get { return _y; }
			set { _y = value; }
		} 
		
		public double U
		{
			get { return _z; }
			set { _z = value; }
		} 

		public double V
		{
			get { return _w; }
			set { _w = value; }
		} 

		/// <summary>
		/// Returns the same pointer after filling it, so the call can be used inline.
		/// </summary>
		public unsafe NativeVec4d* ToNative(NativeVec4d* v)
		{
			Module1.SetValues(v, _x, _y, _z, _w);
			return v;
		}
	}
}
