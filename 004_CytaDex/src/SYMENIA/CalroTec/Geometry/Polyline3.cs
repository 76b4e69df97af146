using System;
using System.Collections.Generic;

namespace SYMENIA.CalroTec.Geometry
{
	/// <summary>
	/// An open line in 3D through the points in order.
	/// </summary>
	[Serializable]
	public class Polyline3 : Points3, IPolyline3
	{
		public Polyline3(Vec3[] points)
			: base(points, true)
		{
		}

		public Polyline3(ICollection<Vec3> other)
			: base(other)
		{
		}

		public Polyline3(Polyline3 other)
			: base(other)
		{
		}

		public Polyline3(int capacity)
			: base(capacity)
		{
		}

		public Polyline3()
		{
		}

		public double Length()
		{
			return Module1.PathLength3(this);
		}

		public List<Vec3> IntervalPoints(double interval, bool includeExistingPoints)
		{
			return Module1.SampleAlongPolyline3(this, interval, 0, includeExistingPoints);
		}

		/// <summary>
		/// The point at distance d along the line from the first vertex; distances past either end
		/// give the end vertex.
		/// </summary>
		public Vec3 PointAtDistance(double d)
		{
			if (P.Length == 0)
			{
				return default(Vec3);
			}
			double walked = 0.0;
			for (int i = 0; i < P.Length - 1; i++)
			{
				double segment = P[i].DistanceTo(ref P[i + 1]);
				if (d <= walked + segment && segment > 0.0)
				{
					double f = Math.Max(0.0, (d - walked) / segment);
					return P[i] + (P[i + 1] - P[i]) * f;
				}
				walked += segment;
			}
			return P[P.Length - 1];
		}

		/// <summary>
		/// Returns this instance, not a copy.
		/// </summary>
		public virtual Polyline3 GetPolyline()
		{
			return this;
		}
	}
}
