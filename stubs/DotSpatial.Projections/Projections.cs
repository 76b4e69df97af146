// Stand-in for DotSpatial.Projections (not served), written from its caller CalroTec/Geometry/General.vb
// (ProjectLatLong): the members it calls. The reprojection is handed on to ProjNET. ProjNET holds no EPSG
// database, so FromEpsgCode knows the codes it can build from their definitions: geographic WGS84 (4326) and
// NAD83 (4269), and the UTM zones on WGS84 (32601-32660 north, 32701-32760 south) and NAD83 (26901-26923).
using System;
using System.Globalization;
using ProjNet.CoordinateSystems;
using ProjNet.CoordinateSystems.Transformations;

namespace DotSpatial.Projections
{
    public class ProjectionInfo
    {
        internal CoordinateSystem System { get; }
        internal ProjectionInfo(CoordinateSystem system) { System = system; }

        private const string Wgs84Geog = "GEOGCS[\"WGS 84\",DATUM[\"WGS_1984\",SPHEROID[\"WGS 84\",6378137,298.257223563]],PRIMEM[\"Greenwich\",0],UNIT[\"degree\",0.0174532925199433]]";
        private const string Nad83Geog = "GEOGCS[\"NAD83\",DATUM[\"North_American_Datum_1983\",SPHEROID[\"GRS 1980\",6378137,298.257222101],TOWGS84[0,0,0,0,0,0,0]],PRIMEM[\"Greenwich\",0],UNIT[\"degree\",0.0174532925199433]]";

        internal static ProjectionInfo FromWkt(string wkt) => new ProjectionInfo(new CoordinateSystemFactory().CreateFromWkt(wkt));

        private static string Utm(string geog, int zone, bool north) => string.Format(CultureInfo.InvariantCulture,
            "PROJCS[\"UTM zone {0}{1}\",{2},PROJECTION[\"Transverse_Mercator\"],PARAMETER[\"latitude_of_origin\",0],PARAMETER[\"central_meridian\",{3}],PARAMETER[\"scale_factor\",0.9996],PARAMETER[\"false_easting\",500000],PARAMETER[\"false_northing\",{4}],UNIT[\"metre\",1]]",
            zone, north ? "N" : "S", geog, zone * 6 - 183, north ? 0 : 10000000);

        public static ProjectionInfo FromEpsgCode(int code)
        {
            if (code == 4326) return FromWkt(Wgs84Geog);
            if (code == 4269) return FromWkt(Nad83Geog);
            if (code >= 32601 && code <= 32660) return FromWkt(Utm(Wgs84Geog, code - 32600, true));
            if (code >= 32701 && code <= 32760) return FromWkt(Utm(Wgs84Geog, code - 32700, false));
            if (code >= 26901 && code <= 26923) return FromWkt(Utm(Nad83Geog, code - 26900, true));
            throw new NotSupportedException("EPSG code " + code + " is not known to this stand-in");
        }

        internal static readonly ProjectionInfo Nad83 = FromWkt(Nad83Geog);
    }

    public static class KnownCoordinateSystems
    {
        public static GeographicSystems Geographic { get; } = new GeographicSystems();
    }

    public class GeographicSystems
    {
        public NorthAmerica NorthAmerica { get; } = new NorthAmerica();
    }

    public class NorthAmerica
    {
        public ProjectionInfo NorthAmericanDatum1983 => ProjectionInfo.Nad83;
    }

    public static class Reproject
    {
        /// <summary>
        /// Reprojects numPoints x,y pairs of xy from startIndex on, in place; z is left as it is.
        /// </summary>
        public static void ReprojectPoints(double[] xy, double[] z, ProjectionInfo source, ProjectionInfo dest, int startIndex, int numPoints)
        {
            MathTransform t = new CoordinateTransformationFactory().CreateFromCoordinateSystems(source.System, dest.System).MathTransform;
            for (int i = startIndex; i < startIndex + numPoints; i++)
            {
                double x = xy[2 * i], y = xy[2 * i + 1];
                t.Transform(ref x, ref y);
                xy[2 * i] = x;
                xy[2 * i + 1] = y;
            }
        }
    }
}
