using System;

namespace CoordinateSystem
{
    /// <summary>
    /// Thrown by Projection when a coordinate system code is unknown or a point cannot be transformed.
    /// </summary>
    public class ProjectionException : Exception
    {
        public ProjectionException(string message) : base(message)
        {
        }
    }
}
