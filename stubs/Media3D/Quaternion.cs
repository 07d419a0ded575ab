// A stand-in for WPF's System.Windows.Media.Media3D.Quaternion (Mono has no WPF): only the axis-angle constructor 012 calls.
using System;

namespace System.Windows.Media.Media3D
{
    public struct Quaternion
    {
        /// <summary>Rotation of angleInDegrees about axis (right-handed), as in WPF.</summary>
        public Quaternion(Vector3D axisOfRotation, double angleInDegrees)
        {
            double length = axisOfRotation.Length;
            if (length == 0)
                throw new InvalidOperationException("Zero-length axis of rotation.");
            double half = (angleInDegrees % 360.0) * Math.PI / 360.0;
            Vector3D v = axisOfRotation * (Math.Sin(half) / length);
            X = v.X; Y = v.Y; Z = v.Z;
            W = Math.Cos(half);
        }

        public double X { get; private set; }
        public double Y { get; private set; }
        public double Z { get; private set; }
        public double W { get; private set; }
    }
}
