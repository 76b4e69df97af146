/*
 * An axis-aligned box in four dimensions kept as eight independent bounds. A new box starts empty,
 * with each min at double.MaxValue and each max at double.MinValue. The first Combine therefore
 * sets both bounds of each axis to that point, and later calls only widen them. Delta and Midpoint
 * are computed on each access. ToNative copies the bounds into a native structure.
 */
using System;

namespace SYMENIA.ManagedGeometry
{
	public sealed class AABB4d
	{
		/// <summary>
		/// This inverted start marks an empty box. For an empty box, each Delta component overflows
		/// to negative infinity and each Midpoint component is 0.
		/// </summary>
		private double _minX = double.MaxValue;

		private double _maxX = double.MinValue;

		private double _minY = double.MaxValue;

		private double _maxY = double.MinValue;

		private double _minZ = double.MaxValue;

		private double _maxZ = double.MinValue;

		private double _minW = double.MaxValue;

		private double _maxW = double.MinValue;

		public Vec4d Delta => new Vec4d(_maxX - _minX, _maxY - _minY, _maxZ - _minZ, _maxW - _minW);

		public double DeltaX => _maxX - _minX;

		public double DeltaY => _maxY - _minY;

		public double DeltaZ => _maxZ - _minZ;

		public double DeltaW => _maxW - _minW;

		public Vec4d Midpoint => new Vec4d((_minX + _maxX) * 0.5, (_minY + _maxY) * 0.5, (_minZ + _maxZ) * 0.5, (_minW + _maxW) * 0.5);

		public double MidpointX => (_minX + _maxX) * 0.5;

		public double MidpointY => (_minY + _maxY) * 0.5;

		public double MidpointZ => (_minZ + _maxZ) * 0.5;

		public double MidpointW => (_minW + _maxW) * 0.5;

		/// <summary>
		/// The setters do not enforce min ≤ max. The same holds for the eight-value constructor and
		/// the two-point constructor.
		/// </summary>
		public double MinX
		{
			get
			{
				return _minX;
			}
			set
			{
				_minX = value;
			}
		}

		public double MaxX
		{
			get
			{
				return _maxX;
			}
			set
			{
				_maxX = value;
			}
		}

		public double MinY
		{
			get
			{
				return _minY;
			}
			set
			{
				_minY = value;
			}
		}

		public double MaxY
		{
			get
			{
				return _maxY;
			}
			set
			{
				_maxY = value;
			}
		}

		public double MinZ
		{
			get
			{
				return _minZ;
			}
			set
			{
				_minZ = value;
			}
		}

		public double MaxZ
		{
			get
			{
				return _maxZ;
			}
			set
			{
				_maxZ = value;
			}
		}

		public double MinW
		{
			get
			{
				return _minW;
			}
			set
			{
				_minW = value;
			}
		}

		public double MaxW
		{
			get
			{
				return _maxW;
			}
			set
			{
				_maxW = value;
			}
		}

		/// <summary>
		/// Writes into the caller's structure and returns the same pointer. The bounds are passed
		/// as a min, max pair for each axis in X, Y, Z, W order.
		/// </summary>
		public unsafe CytaDex.NativeBox4d* ToNative(CytaDex.NativeBox4d* a)
		{
			Module1.SetMinMax(a, _minX, _maxX, _minY, _maxY, _minZ, _maxZ, _minW, _maxW);
			return a;
		}

		public AABB4d(AABB4d bb)
		{
			_minX = bb._minX;
			_maxX = bb._maxX;
			_minY = bb._minY;
			_maxY = bb._maxY;
			_minZ = bb._minZ;
			_maxZ = bb._maxZ;
			_minW = bb._minW;
			_maxW = bb._maxW;
		}

		public AABB4d(double minX, double maxX, double minY, double maxY, double minZ, double maxZ, double minW, double maxW)
		{
			_minX = minX;
			_maxX = maxX;
			_minY = minY;
			_maxY = maxY;
			_minZ = minZ;
			_maxZ = maxZ;
			_minW = minW;
			_maxW = maxW;
		}

		public AABB4d(Vec4d minPoint, Vec4d maxPoint)
		{
			_minX = minPoint.X;
			_maxX = maxPoint.X;
			_minY = minPoint.Y;
			_maxY = maxPoint.Y;
			_minZ = minPoint.Z;
			_maxZ = maxPoint.Z;
			_minW = minPoint.W;
			_maxW = maxPoint.W;
		}

		public AABB4d()
		{
		}

		/// <summary>
		/// Each axis grows on its own. For example, an empty box after Combine(1,2,3,4) and then
		/// Combine(0,5,3,4) has X in [0,1] and Y in [2,5]. A NaN argument turns that axis's bounds
		/// into NaN, because Math.Min and Math.Max return NaN.
		/// </summary>
		public void Combine(double x, double y, double z, double w)
		{
			_minX = Math.Min(_minX, x);
			_maxX = Math.Max(_maxX, x);
			_minY = Math.Min(_minY, y);
			_maxY = Math.Max(_maxY, y);
			_minZ = Math.Min(_minZ, z);
			_maxZ = Math.Max(_maxZ, z);
			_minW = Math.Min(_minW, w);
			_maxW = Math.Max(_maxW, w);
		}

		public void Combine(Vec4d v)
		{
			Combine(v.X, v.Y, v.Z, v.W);
		}
	}
}
