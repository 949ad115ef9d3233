/*
 * Defines the SI prefixes from tera down to pico as fixed instances, gathers them by reflection
 * into an array ordered from largest to smallest exponent, and picks a prefix for a number from
 * its base-10 logarithm. Each prefix converts to its power of ten as a double or as an exact
 * decimal.
 */
using System;
using System.Linq;

namespace SIUnit
{
    public sealed class SiPrefix : IComparable<SiPrefix>
    {
        private const int num10 = 10;
        public readonly int Exponent;
        public readonly char Symbol;

        private SiPrefix(char s, int e)
        {
            Symbol = s;
            Exponent = e;
        }

        public static readonly SiPrefix T = new SiPrefix('T', 12);
        public static readonly SiPrefix G = new SiPrefix('G', 9);
        public static readonly SiPrefix M = new SiPrefix('M', 6);
        public static readonly SiPrefix k = new SiPrefix('k', 3);
        public static readonly SiPrefix m = new SiPrefix('m', -3);
        public static readonly SiPrefix u = new SiPrefix('u', -6);
        public static readonly SiPrefix n = new SiPrefix('n', -9);
        public static readonly SiPrefix p = new SiPrefix('p', -12);

        public static readonly SiPrefix[] Items;

        /// <summary>
        /// Field initializers run before this body, so every prefix is already set. The FieldType
        /// filter keeps only the eight prefix fields and leaves out Items itself, which is an
        /// array. Sorting puts T first and p last, and GetSuitablePrefix relies on that order.
        /// </summary>
        static SiPrefix()
        {
            var t = typeof(SiPrefix);
            Items = t.GetFields(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Static)
                .Where(f => t == f.FieldType)
                .Select(f => new
                {
                    Field = f,
                    Prefix = f.GetValue(t) as SiPrefix
                })
                .OrderByDescending(a => a.Prefix.Exponent)
                .Select(a => a.Prefix)
                .ToArray();
        }

        /// <summary>
        /// Returns the first prefix, from largest down, whose exponent is not above the value's
        /// log10 and has the same sign. For example, 2500 has log 3.40 and gets k; 0.5 has log
        /// -0.30 and gets m; 5 has log 0.70, fits no positive prefix, and gets null. Exactly 1 has
        /// log 0, whose sign is 0, so it also gets null.
        /// </summary>
        internal static SiPrefix GetSuitablePrefix<T>(T tValue)
            where T : struct, IConvertible
        {
            var value = tValue.ToDouble(null);
            // Zero returns early, because Log10 of zero is negative infinity.
            if (0 == value) return null;

            var v = Math.Abs(value);

            var exp = Math.Log10(v);
            var prefix = Items.FirstOrDefault(p => p.Exponent <= exp && Math.Sign(exp) == Math.Sign(p.Exponent));
            // Values below the smallest exponent, such as 1e-15 with log -15, fall back to the
            // smallest prefix, p, which Min finds through CompareTo.
            if (prefix == null && exp < 0)
            {
                prefix = Items.Min();
            }

            return prefix;
        }

        public double ToDouble()
        {
            return Math.Pow(num10, Exponent);
        }

        /// <summary>
        /// Builds the power by repeatedly multiplying or dividing by ten, so the decimal result is
        /// exact. For -3 it divides three times to give 0.001.
        /// </summary>
        public decimal ToDecimal()
        {
            var ret = decimal.One;
            var ten = num10;
            if (Exponent < 0)
            {
                for (var i = 0; Exponent < i; i--)
                {
                    ret /= ten;
                }
            }
            else
            {
                for (var i = 0; i < Exponent; i++)
                {
                    ret *= ten;
                }
            }

            return ret;
        }

        /// <summary>
        /// Orders by exponent. The difference stays small because exponents lie between -12 and 12.
        /// </summary>
        public int CompareTo(SiPrefix other)
        {
            return Exponent - other.Exponent;
        }
    }
}
