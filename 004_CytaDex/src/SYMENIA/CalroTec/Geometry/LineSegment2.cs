/*
 * Represents a 2D segment as two Vec2 endpoints. IntersectsWithSegment solves the two parametric
 * line equations for the crossing point, snaps that point onto any endpoint within a per-axis
 * tolerance, and then accepts the hit only if both parameters fall in [0,1] plus a small slack.
 * Results come back through ref arguments. Slope reports dy/dx.
 */
using System;

namespace SYMENIA.CalroTec.Geometry
{
	[Serializable]
	public struct LineSegment2
	{
		public Vec2 StartPoint;

		public Vec2 EndPoint;

		public LineSegment2(Vec2 startPoint, Vec2 endPoint)
		{
			StartPoint = startPoint;
			EndPoint = endPoint;
		}

		/// <summary>
		/// Returns whether the segments meet, writing the point into intersectPoint and whether it
		/// is an endpoint into isEndPoint. When the segments are parallel and share no endpoint,
		/// intersectPoint is left as the caller passed it.
		/// </summary>
		public bool IntersectsWithSegment(ref LineSegment2 other, ref Vec2 intersectPoint, ref bool isEndPoint, double endPointTolerance)
		{
			isEndPoint = false;
			double x1 = StartPoint.X;
			double y1 = StartPoint.Y;
			double x2 = EndPoint.X;
			double y2 = EndPoint.Y;
			double x3 = other.StartPoint.X;
			double y3 = other.StartPoint.Y;
			double x4 = other.EndPoint.X;
			double y4 = other.EndPoint.Y;
			double dx1 = x2 - x1;
			double dy1 = y2 - y1;
			double dx2 = x4 - x3;
			double dy2 = y4 - y3;
			// This is the 2D cross product of the two direction vectors. Near zero means the
			// segments are parallel, or at least one has zero length.
			double denominator = dx1 * dy2 - dy1 * dx2;
			if (Math.Abs(denominator) < 1E-10)
			{
				// Parallel segments count as touching only when an endpoint matches exactly, with
				// this segment's end checked before its start. Collinear overlapping segments with
				// no shared endpoint return false.
				if ((x2 == x3 && y2 == y3) || (x2 == x4 && y2 == y4))
				{
					intersectPoint.X = x2;
					intersectPoint.Y = y2;
					isEndPoint = true;
					return true;
				}
				if ((x1 == x3 && y1 == y3) || (x1 == x4 && y1 == y4))
				{
					intersectPoint.X = x1;
					intersectPoint.Y = y1;
					isEndPoint = true;
					return true;
				}
				return false;
			}
			double offsetY = y1 - y3;
			double offsetX = x1 - x3;
			// t1 runs along this segment (0 at StartPoint, 1 at EndPoint) and t2 runs along other.
			// For example, (0,0)-(2,0) against (1,-1)-(1,1) gives denominator 4 and t1 = t2 = 0.5,
			// so the point is (1,0).
			double t1 = (offsetY * dx2 - offsetX * dy2) / denominator;
			double t2 = (offsetY * dx1 - offsetX * dy1) / denominator;
			intersectPoint.X = dx1 * t1 + x1;
			intersectPoint.Y = dy1 * t1 + y1;
			// Each axis is compared separately, so the snap zone is a square, not a circle. The
			// checks run in order, so a later endpoint overrides an earlier one when several are
			// close.
			if (Math.Abs(intersectPoint.X - x1) < endPointTolerance && Math.Abs(intersectPoint.Y - y1) < endPointTolerance)
			{
				intersectPoint.X = x1;
				intersectPoint.Y = y1;
				isEndPoint = true;
			}
			if (Math.Abs(intersectPoint.X - x2) < endPointTolerance && Math.Abs(intersectPoint.Y - y2) < endPointTolerance)
			{
				intersectPoint.X = x2;
				intersectPoint.Y = y2;
				isEndPoint = true;
			}
			if (Math.Abs(intersectPoint.X - x3) < endPointTolerance && Math.Abs(intersectPoint.Y - y3) < endPointTolerance)
			{
				intersectPoint.X = x3;
				intersectPoint.Y = y3;
				isEndPoint = true;
			}
			if (Math.Abs(intersectPoint.X - x4) < endPointTolerance && Math.Abs(intersectPoint.Y - y4) < endPointTolerance)
			{
				intersectPoint.X = x4;
				intersectPoint.Y = y4;
				isEndPoint = true;
			}
			// The fixed slack of 0.0005 in coordinate units is turned into parameter units by
			// dividing by 0.75 of the segment's Manhattan length. A horizontal segment of length 2
			// gets 0.0005/1.5 ≈ 0.00033.
			double tolerance1 = 0.0005 / ((Math.Abs(dy1) + Math.Abs(dx1)) * 0.75);
			double tolerance2 = 0.0005 / ((Math.Abs(dx2) + Math.Abs(dy2)) * 0.75);
			if (t1 >= 0.0 - tolerance1 && t1 <= tolerance1 + 1.0 && t2 >= 0.0 - tolerance2 && t2 <= tolerance2 + 1.0)
			{
				return true;
			}
			// On a miss the flag is cleared, but intersectPoint keeps the point where the infinite
			// lines cross.
			isEndPoint = false;
			return false;
		}

		/// <summary>
		/// Vertical and zero-length segments both give positive infinity, whichever way the segment
		/// points.
		/// </summary>
		public double Slope()
		{
			if (EndPoint.X == StartPoint.X)
			{
				return double.PositiveInfinity;
			}
			return (EndPoint.Y - StartPoint.Y) / (EndPoint.X - StartPoint.X);
		}
	}
}
