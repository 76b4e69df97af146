/*
 * A serializable pair of 3D end points, stored as given without checks.
 */
using System;

namespace SYMENIA.CalroTec.Geometry
{
	[Serializable]
	public struct LineSegment3
	{
		public Vec3 StartPoint;

		public Vec3 EndPoint;

		public LineSegment3(Vec3 startPoint, Vec3 endPoint)
		{
			StartPoint = startPoint;
			EndPoint = endPoint;
		}
	}
}
