// Stands in for System.Device.Location.GeoCoordinate (System.Device.dll, which Mono lacks).
using System;

namespace System.Device.Location
{
    public class GeoCoordinate
    {
        public GeoCoordinate(double latitude, double longitude) { Latitude = latitude; Longitude = longitude; }
        public double Latitude { get; }
        public double Longitude { get; }

        /// <summary>Distance in metres on a sphere of the mean Earth radius (haversine).</summary>
        public double GetDistanceTo(GeoCoordinate other)
        {
            const double raio = 6376500.0;
            double rad(double g) => g * Math.PI / 180.0;
            double dLat = rad(other.Latitude - Latitude), dLon = rad(other.Longitude - Longitude);
            double a = Math.Pow(Math.Sin(dLat / 2), 2) + Math.Cos(rad(Latitude)) * Math.Cos(rad(other.Latitude)) * Math.Pow(Math.Sin(dLon / 2), 2);
            return raio * 2 * Math.Atan2(Math.Sqrt(a), Math.Sqrt(1 - a));
        }
    }
}
