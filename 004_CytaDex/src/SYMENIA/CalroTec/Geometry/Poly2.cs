using System;
using System.Collections.Generic;

namespace SYMENIA.CalroTec.Geometry
{
	/// <summary>
	/// A closed polygon in plan; the last point joins back to the first implicitly.
	/// </summary>
	[Serializable]
	public class Poly2 : Points2, IPolygon2
	{
		public Poly2(IEnumerable<Vec2> other)
			: base(other)
		{
		}

		public Poly2(Poly2 other)
			: base(other)
		{
		}

		public Poly2(int capacity)
			: base(capacity)
		{
		}

		public Poly2()
		{
		}

		public bool PointInside(Vec2 point)
		{
			return Module1.IsPointInPolygon(P, (ulong)P.Length, point.X, point.Y);
		}

		public bool PointInside(double x, double y)
		{
			return Module1.IsPointInPolygon(P, (ulong)P.Length, x, y);
		}

		/// <summary>
		/// A point strictly inside the polygon: a horizontal line through the middle of the
		/// vertex heights is cut by the edges, and the midpoint of the widest inside span is taken.
		/// A polygon with no area gives its first vertex.
		/// </summary>
		public Vec2 FindAnInsidePoint()
		{
			if (P.Length == 0)
			{
				return default(Vec2);
			}
			var ys = new List<double>();
			foreach (var p in P)
			{
				ys.Add(p.Y);
			}
			ys.Sort();
			for (int k = 0; k < ys.Count - 1; k++)
			{
				// try the middle of each band between distinct vertex heights, widest first found
				int i = (ys.Count / 2 + k) % (ys.Count - 1);
				if (ys[i + 1] <= ys[i])
				{
					continue;
				}
				double y = (ys[i] + ys[i + 1]) * 0.5;
				var xs = new List<double>();
				for (int a = 0, b = P.Length - 1; a < P.Length; b = a++)
				{
					if ((P[a].Y > y) != (P[b].Y > y))
					{
						xs.Add(P[b].X + (y - P[b].Y) * (P[a].X - P[b].X) / (P[a].Y - P[b].Y));
					}
				}
				xs.Sort();
				double best = -1.0;
				Vec2 result = default(Vec2);
				for (int j = 0; j + 1 < xs.Count; j += 2)
				{
					if (xs[j + 1] - xs[j] > best)
					{
						best = xs[j + 1] - xs[j];
						result = new Vec2((xs[j] + xs[j + 1]) * 0.5, y);
					}
				}
				if (best > 0.0)
				{
					return result;
				}
			}
			return P[0];
		}

		/// <summary>
		/// The edges in order, the last one closing back to the first point.
		/// </summary>
		public IList<LineSegment2> ToLineSegments()
		{
			var segments = new List<LineSegment2>(P.Length);
			for (int i = 0; i < P.Length; i++)
			{
				segments.Add(new LineSegment2(P[i], P[(i + 1) % P.Length]));
			}
			return segments;
		}

		/// <summary>
		/// Returns this instance, not a copy.
		/// </summary>
		public virtual Poly2 GetPoly()
		{
			return this;
		}
	}
}
