using System;

namespace SYMENIA.CalroTec.Geometry
{
	[Serializable]
	public partial struct Plane
	{
		public Vec3 point;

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
		/// Plane from Ax+By+Cz+D=0; the normal is not normalized, so distances come out scaled by
		/// its length.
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
		/// Vertical plane through the line p1→p2 with a unit normal rotated +90° in XY; equal
		/// points give a zero length and NaN.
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
			double num = perpendicular.Length();
			Vec3 normal = new Vec3
			{
				X = perpendicular.X / num,
				Y = perpendicular.Y / num,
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
			ref Vec3 reference = ref normal;
			// D = -(normal·point), e.g. normal (0,0,1) at point (0,0,5) gives -5.
			return 0.0 - (point.Y * reference.Y + point.X * reference.X + point.Z * reference.Z);
		}

		public void UpdateD(double value)
		{
			// Solves the plane equation for the coordinate whose normal component is the largest
			// divisor, keeping the other two point coordinates; a zero normal divides by zero.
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

		public Vec3 Right()
		{
			double z = normal.Z;
			// Near-upward normals use the X axis; otherwise the vector returned is not normalized.
			if (z > 0.999)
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
		/// Divides by the normal component, so a plane parallel to that axis yields infinity or
		/// NaN.
		/// </summary>
		public double CalcZ(double x, double y)
		{
			double x2 = normal.X;
			double y2 = normal.Y;
			double z = normal.Z;
			return (0.0 - GetD() - x2 * x - y2 * y) / z;
		}

		public double CalcY(double x, double z)
		{
			double x2 = normal.X;
			double z2 = normal.Z;
			double y = normal.Y;
			return (0.0 - GetD() - x2 * x - z2 * z) / y;
		}

		public double CalcX(double y, double z)
		{
			double y2 = normal.Y;
			double z2 = normal.Z;
			double x = normal.X;
			return (0.0 - GetD() - y2 * y - z2 * z) / x;
		}

		/// <summary>
		/// A true distance only when the normal has unit length.
		/// </summary>
		public double DistanceTo(ref Vec3 point)
		{
			double x = normal.X;
			double y = normal.Y;
			double z = normal.Z;
			return Math.Abs(GetD() + (point.Y * y + point.X * x + point.Z * z));
		}

		public double DistanceToSigned(ref Vec3 point)
		{
			double x = normal.X;
			double y = normal.Y;
			double z = normal.Z;
			return GetD() + (point.Y * y + point.X * x + point.Z * z);
		}

		/// <summary>
		/// Builds the frame from the horizontal part of the normal and world Z, so a horizontal
		/// plane (normal X and Y both zero) yields NaN.
		/// </summary>
		public Mat4 GetTransformToLocalCoords()
		{
			Vec3 vec = new Vec3
			{
				X = normal.X,
				Y = normal.Y,
				Z = 0.0
			};
			double num = vec.Length();
			Vec3 vec2 = new Vec3
			{
				X = vec.X / num,
				Y = vec.Y / num,
				Z = vec.Z / num
			};
			Vec3 vec3 = new Vec3
			{
				X = 0.0,
				Y = 0.0,
				Z = 1.0
			};
			double z = vec3.Z;
			double y = vec2.Y;
			double y2 = vec3.Y;
			double z2 = vec2.Z;
			Vec3 vec4 = default(Vec3);
			vec4.X = y * z - z2 * y2;
			double x = vec3.X;
			double x2 = vec2.X;
			vec4.Y = x * z2 - x2 * z;
			vec4.Z = x2 * y2 - x * y;
			Vec3 vec5 = vec4;
			double length = vec5.Length();
			Vec3 vec6 = vec5;
			Vec3 vec7 = new Vec3
			{
				X = vec6.X / length,
				Y = vec6.Y / length,
				Z = vec6.Z / length
			};
			double num2;
			double num3;
			// Offset divides by the larger horizontal normal component to limit division error.
			if (Math.Abs(normal.X) > Math.Abs(normal.Y))
			{
				num2 = GetD();
				double x3 = normal.X;
				num3 = num2 * x2 / x3;
			}
			else
			{
				num2 = GetD();
				double y3 = normal.Y;
				num3 = num2 * y / y3;
			}
			return new Mat4(vec7.X, vec7.Y, vec7.Z, 0.0, x, y2, z, 0.0, x2, y, z2, num3, 0.0, 0.0, 0.0, 1.0);
		}
	}
}
