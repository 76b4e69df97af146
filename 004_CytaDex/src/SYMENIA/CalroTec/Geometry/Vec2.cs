using System;

namespace SYMENIA.CalroTec.Geometry
{
	/// <summary>
	/// A 2D point or direction held by value, with public fields.
	/// </summary>
	[Serializable]
	public struct Vec2
	{
		public double X;
		public double Y;

		public Vec2(double x, double y)
		{
			X = x;
			Y = y;
		}

		public double Length()
		{
			return Math.Sqrt(X * X + Y * Y);
		}

		public double LengthSquared()
		{
			return X * X + Y * Y;
		}

		public double Dot(Vec2 other)
		{
			return X * other.X + Y * other.Y;
		}

		/// <summary>
		/// The vector scaled to length 1; a zero vector gives NaN components.
		/// </summary>
		public Vec2 Unit()
		{
			double length = Length();
			return new Vec2(X / length, Y / length);
		}

		/// <summary>
		/// Rotated about origin by angle (degrees, clockwise), as Vector2d.Rotate.
		/// </summary>
		public Vec2 GetRotated(Vec2 origin, double angle)
		{
			double c = Math.Cos(angle * Math.PI / 180.0);
			double s = Math.Sin(angle * Math.PI / 180.0);
			double dx = X - origin.X;
			double dy = Y - origin.Y;
			return new Vec2(origin.X + dx * c + dy * s, origin.Y - dx * s + dy * c);
		}

		public double DistanceTo(ref Vec2 other)
		{
			return Math.Sqrt(DistanceSqTo(ref other));
		}

		public double DistanceSqTo(ref Vec2 other)
		{
			double dx = other.X - X;
			double dy = other.Y - Y;
			return dx * dx + dy * dy;
		}

		/// <summary>
		/// Rounds both coordinates in place with Math.Round's default (to even) midpoint rule.
		/// </summary>
		public void Round(int decimalDigits)
		{
			X = Math.Round(X, decimalDigits);
			Y = Math.Round(Y, decimalDigits);
		}

		public static Vec2 operator +(Vec2 a, Vec2 b)
		{
			return new Vec2(a.X + b.X, a.Y + b.Y);
		}

		public static Vec2 operator -(Vec2 a, Vec2 b)
		{
			return new Vec2(a.X - b.X, a.Y - b.Y);
		}

		public static Vec2 operator -(Vec2 a)
		{
			return new Vec2(-a.X, -a.Y);
		}

		public static Vec2 operator *(Vec2 a, double c)
		{
			return new Vec2(a.X * c, a.Y * c);
		}

		public static Vec2 operator *(double c, Vec2 a)
		{
			return new Vec2(a.X * c, a.Y * c);
		}

		/// <summary>
		/// Exact comparison of both coordinates; Nothing (default) is the origin.
		/// </summary>
		public static bool operator ==(Vec2 a, Vec2 b)
		{
			return a.X == b.X && a.Y == b.Y;
		}

		public static bool operator !=(Vec2 a, Vec2 b)
		{
			return !(a == b);
		}

		public override bool Equals(object obj)
		{
			return obj is Vec2 other && this == other;
		}

		public override int GetHashCode()
		{
			return X.GetHashCode() * 397 ^ Y.GetHashCode();
		}

		public static Vec2 operator /(Vec2 a, double c)
		{
			return new Vec2(a.X / c, a.Y / c);
		}

		public override string ToString()
		{
			return String.Format("({0}, {1})", X, Y);
		}
	}
}
