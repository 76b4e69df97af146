/*
 * Sixteen double fields hold the matrix, and the point operator reads them directly.
 * Multiplication and inversion copy them to a flat row-major array, work there and rebuild a Mat4.
 */
using System;

namespace SYMENIA.CalroTec.Geometry
{
	/// <summary>
	/// A 4x4 matrix held by value, row-major: mRC is row R, column C, and m03/m13/m23 hold the
	/// translation.
	/// </summary>
	[Serializable]
	public struct Mat4
	{
		public double m00, m01, m02, m03;
		public double m10, m11, m12, m13;
		public double m20, m21, m22, m23;
		public double m30, m31, m32, m33;

		public Mat4(double m00, double m01, double m02, double m03,
					double m10, double m11, double m12, double m13,
					double m20, double m21, double m22, double m23,
					double m30, double m31, double m32, double m33)
		{
			this.m00 = m00; this.m01 = m01; this.m02 = m02; this.m03 = m03;
			this.m10 = m10; this.m11 = m11; this.m12 = m12; this.m13 = m13;
			this.m20 = m20; this.m21 = m21; this.m22 = m22; this.m23 = m23;
			this.m30 = m30; this.m31 = m31; this.m32 = m32; this.m33 = m33;
		}

		public static Mat4 Identity
		{
			get { return new Mat4(1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1); }
		}

		private double[] ToArray()
		{
			return new double[] { m00, m01, m02, m03, m10, m11, m12, m13, m20, m21, m22, m23, m30, m31, m32, m33 };
		}

		private static Mat4 FromArray(double[] a)
		{
			return new Mat4(a[0], a[1], a[2], a[3], a[4], a[5], a[6], a[7], a[8], a[9], a[10], a[11], a[12], a[13], a[14], a[15]);
		}

		/// <summary>
		/// Point transform: the affine part plus the division by the fourth row, as Matrix4d does.
		/// </summary>
		public static Vec3 operator *(Mat4 m, Vec3 v)
		{
			// The fourth row gives the homogeneous w. With a last row of 0, 0, 0, 1, w is 1 and
			// the division changes nothing, while a w of zero gives infinite or NaN coordinates.
			double w = m.m30 * v.X + m.m31 * v.Y + m.m32 * v.Z + m.m33;
			return new Vec3(
				(m.m00 * v.X + m.m01 * v.Y + m.m02 * v.Z + m.m03) / w,
				(m.m10 * v.X + m.m11 * v.Y + m.m12 * v.Z + m.m13) / w,
				(m.m20 * v.X + m.m21 * v.Y + m.m22 * v.Z + m.m23) / w);
		}

		public static Mat4 operator *(Mat4 a, Mat4 b)
		{
			double[] x = a.ToArray(), y = b.ToArray(), r = new double[16];
			// Entry i, j is row i of a dotted with column j of b, so applying a * b to a point
			// matches applying b first, then a.
			for (int i = 0; i < 4; i++)
				for (int j = 0; j < 4; j++)
					r[i * 4 + j] = x[i * 4] * y[j] + x[i * 4 + 1] * y[4 + j] + x[i * 4 + 2] * y[8 + j] + x[i * 4 + 3] * y[12 + j];
			return FromArray(r);
		}

		/// <summary>
		/// The inverse by Gauss-Jordan elimination with partial pivoting; a singular matrix gives
		/// infinite or NaN entries.
		/// </summary>
		public Mat4 GetInverted()
		{
			double[] a = ToArray();
			// inv starts as the identity and takes every swap and row operation done on a, so it
			// becomes the inverse once a is reduced to the identity.
			double[] inv = Identity.ToArray();
			for (int col = 0; col < 4; col++)
			{
				// Among the rows from col down, the row with the largest entry in this column is
				// swapped up, so d is zero only if that whole column is zero.
				int pivot = col;
				for (int row = col + 1; row < 4; row++)
					if (Math.Abs(a[row * 4 + col]) > Math.Abs(a[pivot * 4 + col])) pivot = row;
				if (pivot != col)
				{
					for (int k = 0; k < 4; k++)
					{
						double t = a[col * 4 + k]; a[col * 4 + k] = a[pivot * 4 + k]; a[pivot * 4 + k] = t;
						t = inv[col * 4 + k]; inv[col * 4 + k] = inv[pivot * 4 + k]; inv[pivot * 4 + k] = t;
					}
				}
				double d = a[col * 4 + col];
				for (int k = 0; k < 4; k++) { a[col * 4 + k] /= d; inv[col * 4 + k] /= d; }
				for (int row = 0; row < 4; row++)
				{
					if (row == col) continue;
					double f = a[row * 4 + col];
					// For a translation by 5 in X, column 3 gives f = 5 in row 0, so row 0 of inv
					// loses 5 times row 3 and m03 of the inverse becomes -5.
					if (f == 0) continue;
					for (int k = 0; k < 4; k++) { a[row * 4 + k] -= f * a[col * 4 + k]; inv[row * 4 + k] -= f * inv[col * 4 + k]; }
				}
			}
			return FromArray(inv);
		}
	}
}
