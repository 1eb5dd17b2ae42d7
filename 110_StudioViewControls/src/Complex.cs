using System;

namespace Studio.View.Controls
{
    /// <summary>
    /// A complex value: either rectangular (Re, Im) or polar (Re = magnitude, Im = angle in degrees),
    /// converted with ToPolar and ToRectangular.
    /// </summary>
    public struct Complex
    {
        public Complex(double re, double im)
            : this()
        {
            Re = re;
            Im = im;
        }

        public double Re { get; set; }

        public double Im { get; set; }

        /// <summary>Takes this value as rectangular and gives (magnitude, angle in degrees).</summary>
        public Complex ToPolar()
        {
            return new Complex(Math.Sqrt(Re * Re + Im * Im), Math.Atan2(Im, Re) * 180.0 / Math.PI);
        }

        /// <summary>Takes this value as (magnitude, angle in degrees) and gives (Re, Im).</summary>
        public Complex ToRectangular()
        {
            double angle = Im * Math.PI / 180.0;
            return new Complex(Re * Math.Cos(angle), Re * Math.Sin(angle));
        }
    }
}
