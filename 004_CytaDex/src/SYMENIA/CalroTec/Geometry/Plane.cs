/*
 * Stores a plane as a point on it plus a normal, and derives D from them on each call instead of
 * storing it. Setting D through UpdateD moves one coordinate of the point so that the plane
 * equation holds. The Calc methods solve Ax+By+Cz+D=0 for one coordinate. The distance methods
 * evaluate that equation at a point. GetTransformToLocalCoords builds a frame for a plane with a
 * horizontal normal component.
 */
using System;

namespace SYMENIA.CalroTec.Geometry
{
	[Serializable]
	public partial struct Plane
	{
		/// <summary>
		/// Any point on the plane, from which GetD derives D.
		/// </summary>
		public Vec3 point;

		/// <summary>
		/// Not every constructor normalizes this. DistanceTo and DistanceToSigned give true
		/// distances only when it has unit length.
		/// </summary>
		public Vec3 normal;

		public double NormalX => normal.X;

		public double NormalY => normal.Y;

		public double NormalZ => normal.Z;

		/// <summary>
		/// Plane through three points, with the unit normal (p2-p1)x(p3-p1): counter-clockwise
		/// points seen from above give an upward normal.
		/// </summary>
		public Plane(ref Vec3 p1, ref Vec3 p2, ref Vec3 p3)
		{
			point = p1;
			normal = (p2 - p1).Cross(p3 - p1).Unit();
		}

		/// <summary>
		/// Plane through point with the given normal, used as it is.
		/// </summary>
		public Plane(ref Vec3 point, ref Vec3 normal)
		{
			this.point = point;
			this.normal = normal;
		}

		/// <summary>
		/// The coefficients of Ax+By+Cz+D=0.
		/// </summary>
		public double A => normal.X;

		public double B => normal.Y;

		public double C => normal.Z;

		public double D => GetD();

		/// <summary>
		/// The normal is (A,B,C) as given and the point starts at the origin. UpdateD then solves
		/// one coordinate. For example, (0,0,1,-5) sets point.Z to 5, giving the plane z=5.
		/// </summary>
		public Plane(double A, double B, double C, double D)
			: this()
		{
			normal = new Vec3
			{
				X = A,
				Y = B,
				Z = C
			};
			UpdateD(D);
		}

		/// <summary>
		/// The normal is the 2D direction rotated 90° counter-clockwise, normalized, with Z=0. If
		/// p1 equals p2 the length is zero and the components become NaN.
		/// </summary>
		public static Plane FromTwoPointsVertical(ref Vec2 p1, ref Vec2 p2)
		{
			Vec2 direction = new Vec2
			{
				X = p2.X - p1.X,
				Y = p2.Y - p1.Y
			};
			Vec2 perpendicular = new Vec2
			{
				X = 0.0 - direction.Y,
				Y = direction.X
			};
			double length = perpendicular.Length();
			Vec3 normal = new Vec3
			{
				X = perpendicular.X / length,
				Y = perpendicular.Y / length,
				Z = 0.0
			};
			Vec3 point = new Vec3
			{
				X = p1.X,
				Y = p1.Y,
				Z = 0.0
			};
			return new Plane(ref point, ref normal);
		}

		public double GetD()
		{
			return 0.0 - (point.Y * normal.Y + point.X * normal.X + point.Z * normal.Z);
		}

		/// <summary>
		/// Keeps the normal and rewrites one coordinate of point so that normal·point = -value. It
		/// uses Z when |Z|&gt;|X|, otherwise Y when |Y|&gt;|X|, otherwise X.
		/// </summary>
		public void UpdateD(double value)
		{
			if (Math.Abs(normal.Z) > Math.Abs(normal.X))
			{
				point.Z = 0.0 - (point.X * normal.X + value + point.Y * normal.Y) / normal.Z;
			}
			else if (Math.Abs(normal.Y) > Math.Abs(normal.X))
			{
				point.Y = 0.0 - (point.X * normal.X + value + point.Z * normal.Z) / normal.Y;
			}
			else
			{
				point.X = 0.0 - (point.Y * normal.Y + value + point.Z * normal.Z) / normal.X;
			}
		}

		/// <summary>
		/// Returns the horizontal vector (normal.Y, -normal.X, 0), which is not normalized. When
		/// the normal points almost straight up, it returns the X axis instead.
		/// </summary>
		public Vec3 Right()
		{
			if (normal.Z > 0.999)
			{
				return new Vec3
				{
					X = 1.0,
					Y = 0.0,
					Z = 0.0
				};
			}
			Vec3 result = default(Vec3);
			result.X = normal.Y;
			result.Y = 0.0 - normal.X;
			result.Z = 0.0;
			return result;
		}

		/// <summary>
		/// Divides by normal.Z, so a vertical plane yields an infinite or NaN result. CalcY and
		/// CalcX behave the same way for their divisors.
		/// </summary>
		public double CalcZ(double x, double y)
		{
			return (0.0 - GetD() - normal.X * x - normal.Y * y) / normal.Z;
		}

		public double CalcY(double x, double z)
		{
			return (0.0 - GetD() - normal.X * x - normal.Z * z) / normal.Y;
		}

		public double CalcX(double y, double z)
		{
			return (0.0 - GetD() - normal.Y * y - normal.Z * z) / normal.X;
		}

		public double DistanceTo(ref Vec3 point)
		{
			return Math.Abs(GetD() + (point.Y * normal.Y + point.X * normal.X + point.Z * normal.Z));
		}

		/// <summary>
		/// Positive on the side the normal points toward.
		/// </summary>
		public double DistanceToSigned(ref Vec3 point)
		{
			return GetD() + (point.Y * normal.Y + point.X * normal.X + point.Z * normal.Z);
		}

		/// <summary>
		/// The z axis is the normal flattened to the XY plane and normalized, the y axis is world
		/// up, and the x axis is their cross product.
		/// </summary>
		public Mat4 GetTransformToLocalCoords()
		{
			Vec3 horizontal = new Vec3
			{
				X = normal.X,
				Y = normal.Y,
				Z = 0.0
			};
			double horizontalLength = horizontal.Length();
			Vec3 zAxis = new Vec3
			{
				X = horizontal.X / horizontalLength,
				Y = horizontal.Y / horizontalLength,
				Z = horizontal.Z / horizontalLength
			};
			Vec3 yAxis = new Vec3
			{
				X = 0.0,
				Y = 0.0,
				Z = 1.0
			};
			Vec3 cross = default(Vec3);
			cross.X = zAxis.Y * yAxis.Z - zAxis.Z * yAxis.Y;
			cross.Y = yAxis.X * zAxis.Z - zAxis.X * yAxis.Z;
			cross.Z = zAxis.X * yAxis.Y - yAxis.X * zAxis.Y;
			double length = cross.Length();
			Vec3 xAxis = new Vec3
			{
				X = cross.X / length,
				Y = cross.Y / length,
				Z = cross.Z / length
			};
			// Both branches give D divided by the normal's horizontal length h, dividing by the
			// larger component. Points on the plane then get local z 0. For example, normal
			// (1,0,0) through (3,0,0) gives offset -3. When h is 0 the result is NaN.
			double offset;
			if (Math.Abs(normal.X) > Math.Abs(normal.Y))
			{
				offset = GetD() * zAxis.X / normal.X;
			}
			else
			{
				offset = GetD() * zAxis.Y / normal.Y;
			}
			return new Mat4(xAxis.X, xAxis.Y, xAxis.Z, 0.0, yAxis.X, yAxis.Y, yAxis.Z, 0.0, zAxis.X, zAxis.Y, zAxis.Z, offset, 0.0, 0.0, 0.0, 1.0);
		}
	}
}
