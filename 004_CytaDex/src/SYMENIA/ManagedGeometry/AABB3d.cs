/*
 * Axis-aligned 3D box held as six min/max doubles. A new box starts inverted, each min at
 * double.MaxValue and each max at double.MinValue, so the first Combine sets both bounds to that
 * point and later calls only widen them.
 */
using System;
using System.Linq;

namespace SYMENIA.ManagedGeometry {
	public sealed partial class AABB3d {
		private double _minX = double.MaxValue;
		private double _maxX = double.MinValue;

		private double _minY = double.MaxValue;
		private double _maxY = double.MinValue;

		private double _minZ = double.MaxValue;
		private double _maxZ = double.MinValue;

		public AABB3d(AABB3d bb) {
			_minX = bb._minX;
			_maxX = bb._maxX;

			_minY = bb._minY;
			_maxY = bb._maxY;

			_minZ = bb._minZ;
			_maxZ = bb._maxZ;
		}

		public AABB3d() { }

		/// <summary>
		/// Values are stored as given, not reordered; a min above its max makes Contains false
		/// everywhere.
		/// </summary>
		public AABB3d(double minX, double maxX, double minY, double maxY, double minZ, double maxZ) {
			_minX = minX;
			_maxX = maxX;

			_minY = minY;
			_maxY = maxY;

			_minZ = minZ;
			_maxZ = maxZ;
		}

		public AABB3d(Vec3d minPoint, Vec3d maxPoint) {
            _minX = minPoint.X;
			_maxX = maxPoint.X;

			_minY = minPoint.Y;
			_maxY = maxPoint.Y;

			_minZ = minPoint.Z;
			_maxZ = maxPoint.Z;
		}

		/// <summary>
		/// On a new box, Combine(1,2,3) gives min and max (1,2,3); a following Combine(0,5,3) gives
		/// min (0,2,3) and max (1,5,3).
		/// </summary>
		public void Combine(double x, double y, double z) {
			_minX = Math.Min(_minX, x);
			_maxX = Math.Max(_maxX, x);

			_minY = Math.Min(_minY, y);
			_maxY = Math.Max(_maxY, y);

			_minZ = Math.Min(_minZ, z);
			_maxZ = Math.Max(_maxZ, z);
		}

		public void Combine(Vec3d v) {
			Combine(v.X, v.Y, v.Z);
		}

		public bool Contains(Vec3d v) {
			return Contains(v.X, v.Y, v.Z);
		}

		/// <summary>
		/// Bounds count as inside.
		/// </summary>
		public bool Contains(double x, double y, double z) {
			return x >= _minX && x <= _maxX && y >= _minY && y <= _maxY && z >= _minZ && z <= _maxZ;
		}

		public Vec3d Delta { get { return new Vec3d(DeltaX, DeltaY, DeltaZ); } }
		/// <summary>
		/// On a box never combined this is MinValue minus MaxValue, which overflows to negative
		/// infinity.
		/// </summary>
		public double DeltaX { get { return (_maxX - _minX); } }
		public double DeltaY { get { return (_maxY - _minY); } }
		public double DeltaZ { get { return (_maxZ - _minZ); } }

		public Vec3d Midpoint { get { return new Vec3d(MidpointX, MidpointY, MidpointZ); } }

		/// <summary>
		/// On a box never combined this is 0, since MaxValue and MinValue cancel.
		/// </summary>
		public double MidpointX { get { return (_minX + _maxX) * 0.5; } }
		public double MidpointY { get { return (_minY + _maxY) * 0.5; } }
		public double MidpointZ { get { return (_minZ + _maxZ) * 0.5; } }

		public double MinX { get { return (_minX); } set { _minX = value; } }
		public double MaxX { get { return (_maxX); } set { _maxX = value; } }

		public double MinY { get { return (_minY); } set { _minY = value; } }
		public double MaxY { get { return (_maxY); } set { _maxY = value; } }

		public double MinZ { get { return (_minZ); } set { _minZ = value; } }
		public double MaxZ { get { return (_maxZ); } set { _maxZ = value; } }
	}
}
