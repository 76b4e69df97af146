/*
 * Shapes hand out their points in 2D through IGeometry2 or in 3D through IGeometry3, and each
 * narrower interface adds a getter returning the shape as a polyline, polygon or mesh.
 */
namespace SYMENIA.CalroTec.Geometry
{
	public interface IGeometry2
	{
		Points2 GetPoints();
	}

	public interface IGeometry3
	{
		Points3 GetPoints();
	}

	public interface IPolyline2 : IGeometry2
	{
		Polyline2 GetPolyline();
	}

	public interface IPolyline3 : IGeometry3
	{
		Polyline3 GetPolyline();
	}

	public interface IPolygon2 : IGeometry2
	{
		Poly2 GetPoly();
	}

	public interface IPolygon3 : IGeometry3
	{
		Poly3 GetPoly();
	}

	public interface IMesh : IGeometry3
	{
		Mesh GetMesh();
	}

	public interface IMesh2 : IGeometry2
	{
		Mesh2 GetMesh();
	}
}
