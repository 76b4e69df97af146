/*
 * Tracks a 2D axis-aligned box as four doubles that Combine can widen and that are read back as
 * extents or midpoints, or written into a native box. The parameterless box starts inverted, with
 * min at double.MaxValue and max at double.MinValue, so the first Combine makes it exactly that
 * point. After that, Combine only widens it. The other constructors copy bounds without checking
 * that min <= max.
 */
using System;

namespace SYMENIA.ManagedGeometry
{
	public sealed class AABB2d
	{
		public AABB2d(AABB2d bb)
		{
			_minX = bb._minX;
			_maxX = bb._maxX;
			_minY = bb._minY;
			_maxY = bb._maxY;
		}

		public AABB2d(double minX, double maxX, double minY, double maxY)
		{
			_minX = minX;
			_maxX = maxX;
			_minY = minY;
			_maxY = maxY;
		}

		public AABB2d(Vec2d minPoint, Vec2d maxPoint)
		{
			_minX = minPoint.X;
			_maxX = maxPoint.X;
			_minY = minPoint.Y;
			_maxY = maxPoint.Y;
		}

        /// <summary>
        /// Field initializers run before every constructor body, so only the parameterless
        /// constructor keeps these inverted values.
        /// </summary>
        private double _minX = double.MaxValue;
        private double _maxX = double.MinValue;
        private double _minY = double.MaxValue;
        private double _maxY = double.MinValue;

		public AABB2d()
		{
			
		}

        /// <summary>
        /// Example: on a new box, Combine(2,5) sets both min and max to (2,5). Combine(-1,7) then
        /// spans X from -1 to 2 and Y from 5 to 7.
        /// </summary>
        public void Combine(double x, double y)
		{
			_minX = Math.Min(_minX, x);
			_maxX = Math.Max(_maxX, x);
			_minY = Math.Min(_minY, y);
			_maxY = Math.Max(_maxY, y);
		}


		public void Combine(Vec2d v)
		{
			Combine(v.X, v.Y);
		}

		public Vec2d Delta
		{
			get
			{
				return new Vec2d(_maxX - _minX, _maxY - _minY);
			}
		}

		/// <summary>
		/// On a box never combined, double.MinValue minus double.MaxValue overflows, so the delta
		/// is negative infinity.
		/// </summary>
		public double DeltaX
		{
			get
			{
				return _maxX - _minX;
			}
		}

		public double DeltaY
		{
			get
			{
				return _maxY - _minY;
			}
		}

		public Vec2d Midpoint
		{
			get
			{
				return new Vec2d((_minX + _maxX) * 0.5, (_minY + _maxY) * 0.5);
			}
		}

		public double MidpointX
		{
			get
			{
				return (_minX + _maxX) * 0.5;
			}
		}

		public double MidpointY
		{
			get
			{
				return (_minY + _maxY) * 0.5;
			}
		}

		public double MinX
		{
			get { return _minX; }
			set { _minX = value; }
		}

		public double MaxX
		{
			get { return _maxX; }
			set { _maxX = value; }
		}

		public double MinY
		{
			get { return _minY; }
			set { _minY = value; }
		}

		public double MaxY
		{
			get { return _maxY; }
			set { _maxY = value; }
		}


		/// <summary>
		/// Returns the pointer it was given after filling it, so the call can be used inline.
		/// </summary>
		public unsafe CytaDex.NativeBox2d* ToNative(CytaDex.NativeBox2d* native)
		{
			Module1.SetMinMax(native, _minX, _maxX, _minY, _maxY);
			return native;
		}
	};
}
