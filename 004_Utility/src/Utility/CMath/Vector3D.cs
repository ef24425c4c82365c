/*
 * Holds three double components X, Y and Z as a mutable point or vector with no arithmetic. The
 * parameterless constructor leaves every component at zero.
 */
using System;

namespace Utility.CMath
{
    public class Vector3D : IDisposable
    {
        private double _dx;
        private double _dy;
        private double _dz;        

        public Vector3D(double x, double y, double z)
        {
            _dx = x;
            _dy = y;
            _dz = z;
        }
        
        public Vector3D()
        {

        }

        public double X { 
            get { return _dx; }
            set { _dx = value; }
        }

        public double Y
        {
            get { return _dy; }
            set { _dy = value; }
        }

        public double Z
        {
            get { return _dz; }
            set { _dz = value;  }
        }

        /// <summary>
        /// Subclasses can override this to release their own resources. Disposing has no effect on
        /// the stored components.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // get rid of managed resources
                this.Clear();
            }
        }

        private void Clear()
        {

        }

        /// <summary>
        /// Runs the managed cleanup path and then suppresses finalization.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
