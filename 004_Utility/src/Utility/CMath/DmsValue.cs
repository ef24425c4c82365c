/*
 * Holds an angle as whole degrees, whole minutes and fractional seconds, and converts to and from
 * one decimal-degree number through Value. The three parts are separate fields, so setting one
 * leaves the others unchanged.
 */
using System;

namespace Utility.CMath
{
    public class DmsValue : IDisposable
    {
        private int _iDegree;
        private int _iMinute;
        private double _dSecond;

        public DmsValue(double value)
        {
            this.Value = value;
        }

        public DmsValue(int Degree, int Minute, double Second)
        {
            _iDegree = Degree;
            _iMinute = Minute;
            _dSecond = Second;
        }

        public DmsValue(String Degree, String Minute, String Second)
        {

        }

        public DmsValue()
        {

        }

        public int Degree
        {
            get { return _iDegree; }
            set { _iDegree = value; }
        }

        public int Minute
        {
            get { return _iMinute; }
            set { _iMinute = value; }
        }

        public double Second
        {
            get { return _dSecond; }
            set { _dSecond = value; }
        }

        public double Value
        {
            get
            {
                return  Minute / 60.0 + Degree + Second / 3600.0;
            }
            set
            {
                // Adds a tiny offset in the direction of the sign before truncating toward zero.
                // This makes rounding error such as 9.999999999 give 10 rather than 9. For
                // negative input every part comes out negative, e.g. -10.5 gives -10, -30, 0,
                // which the getter sums back to -10.5.
                int iD = (int)(value + Math.Sign(value) * 0.00000001);
                _iDegree = iD;
                double dM = value - iD;
                int iM = (int)(dM * 60.0 + Math.Sign(dM) * 0.00000001);
                _iMinute = iM;
                // Seconds take what is left after the whole minutes, e.g. 10.51 gives 10 degrees,
                // 30 minutes and about 36 seconds.
                _dSecond = (dM - (iM / 60.0)) * 3600.00;
            }
        }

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

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
