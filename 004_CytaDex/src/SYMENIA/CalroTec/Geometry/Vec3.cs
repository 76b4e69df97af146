using System;

namespace SYMENIA.CalroTec.Geometry
{
	/// <summary>
	/// A 3D point or direction held by value, with public fields so callers can set X, Y and Z in
	/// place.
	/// </summary>
	[Serializable]
	public struct Vec3
	{
		public double X;
		public double Y;
		public double Z;

		public Vec3(double x, double y, double z)
		{
			X = x;
			Y = y;
			Z = z;
		}

		public double Length()
		{
			return Math.Sqrt(X * X + Y * Y + Z * Z);
		}

		public double LengthSquared()
		{
			return X * X + Y * Y + Z * Z;
		}

		public double DistanceTo(ref Vec3 other)
		{
			return Math.Sqrt(DistanceSqTo(ref other));
		}

		public double DistanceSqTo(ref Vec3 other)
		{
			double dx = other.X - X;
			double dy = other.Y - Y;
			double dz = other.Z - Z;
			return dx * dx + dy * dy + dz * dz;
		}

		/// <summary>
		/// Distance in plan, ignoring Z.
		/// </summary>
		public double DistanceXyTo(ref Vec3 other)
		{
			double dx = other.X - X;
			double dy = other.Y - Y;
			return Math.Sqrt(dx * dx + dy * dy);
		}

		public double Dot(Vec3 other)
		{
			return X * other.X + Y * other.Y + Z * other.Z;
		}

		public Vec3 Cross(Vec3 other)
		{
			return new Vec3(Y * other.Z - Z * other.Y, Z * other.X - X * other.Z, X * other.Y - Y * other.X);
		}

		/// <summary>
		/// The vector scaled to length 1; a zero vector gives NaN components.
		/// </summary>
		public Vec3 Unit()
		{
			double length = Length();
			return new Vec3(X / length, Y / length, Z / length);
		}

		public Vec2 ToVec2()
		{
			return new Vec2(X, Y);
		}

		/// <summary>
		/// Rounds each coordinate in place with Math.Round's default (to even) midpoint rule.
		/// </summary>
		public void Round(int decimalDigits)
		{
			X = Math.Round(X, decimalDigits);
			Y = Math.Round(Y, decimalDigits);
			Z = Math.Round(Z, decimalDigits);
		}

		/// <summary>
		/// Rotates the point about the vertical axis through origin by angle (degrees, clockwise seen
		/// from above, as Vector2d.Rotate); Z is kept.
		/// </summary>
		public Vec3 GetRotatedZ(Vec2 origin, double angle)
		{
			double c = Math.Cos(angle * Math.PI / 180.0);
			double s = Math.Sin(angle * Math.PI / 180.0);
			double dx = X - origin.X;
			double dy = Y - origin.Y;
			return new Vec3(origin.X + dx * c + dy * s, origin.Y - dx * s + dy * c, Z);
		}

		/// <summary>
		/// Turned a quarter turn clockwise seen from above: (x, y, z) gives (y, -x, z).
		/// </summary>
		public Vec3 GetRotatedNeg90Z()
		{
			return new Vec3(Y, -X, Z);
		}

		/// <summary>
		/// Turned a quarter turn counter-clockwise seen from above: (x, y, z) gives (-y, x, z).
		/// </summary>
		public Vec3 GetRotated90Z()
		{
			return new Vec3(-Y, X, Z);
		}

		/// <summary>
		/// The area of the triangle this, b, c.
		/// </summary>
		public double GetAreaOfTriangle(Vec3 b, Vec3 c)
		{
			return (b - this).Cross(c - this).Length() / 2;
		}

		/// <summary>
		/// Exact comparison of the three coordinates; Nothing (default) is the origin.
		/// </summary>
		public static bool operator ==(Vec3 a, Vec3 b)
		{
			return a.X == b.X && a.Y == b.Y && a.Z == b.Z;
		}

		public static bool operator !=(Vec3 a, Vec3 b)
		{
			return !(a == b);
		}

		public override bool Equals(object obj)
		{
			return obj is Vec3 other && this == other;
		}

		public override int GetHashCode()
		{
			return (X.GetHashCode() * 397 ^ Y.GetHashCode()) * 397 ^ Z.GetHashCode();
		}

		public static Vec3 operator +(Vec3 a, Vec3 b)
		{
			return new Vec3(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
		}

		public static Vec3 operator -(Vec3 a, Vec3 b)
		{
			return new Vec3(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
		}

		public static Vec3 operator -(Vec3 a)
		{
			return new Vec3(-a.X, -a.Y, -a.Z);
		}

		public static Vec3 operator *(Vec3 a, double c)
		{
			return new Vec3(a.X * c, a.Y * c, a.Z * c);
		}

		public static Vec3 operator *(double c, Vec3 a)
		{
			return new Vec3(a.X * c, a.Y * c, a.Z * c);
		}

		/// <summary>
		/// Component by component, not a dot product.
		/// </summary>
		public static Vec3 operator *(Vec3 a, Vec3 b)
		{
			return new Vec3(a.X * b.X, a.Y * b.Y, a.Z * b.Z);
		}

		public static Vec3 operator /(Vec3 a, double c)
		{
			return new Vec3(a.X / c, a.Y / c, a.Z / c);
		}

		public override string ToString()
		{
			return String.Format("({0}, {1}, {2})", X, Y, Z);
		}
	}
}
