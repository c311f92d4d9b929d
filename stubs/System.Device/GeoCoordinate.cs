// Stand-in for System.Device.Location.GeoCoordinate of .NET Framework's System.Device, which
// Mono lacks: a place on the earth and the great-circle distance to another.
namespace System.Device.Location
{
    public class GeoCoordinate
    {
        const double EarthRadius = 6376500.0;
        readonly double latitude, longitude;

        public GeoCoordinate(double latitude, double longitude)
        {
            this.latitude = latitude;
            this.longitude = longitude;
        }

        /// <summary>The distance in metres to the other place along the earth's surface (haversine).</summary>
        public double GetDistanceTo(GeoCoordinate other)
        {
            double rad = Math.PI / 180;
            double dLat = (other.latitude - latitude) * rad, dLon = (other.longitude - longitude) * rad;
            double a = Math.Pow(Math.Sin(dLat / 2), 2) + Math.Cos(latitude * rad) * Math.Cos(other.latitude * rad) * Math.Pow(Math.Sin(dLon / 2), 2);
            return EarthRadius * 2 * Math.Atan2(Math.Sqrt(a), Math.Sqrt(1 - a));
        }
    }
}
