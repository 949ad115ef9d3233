/*
 * Models a decimal quantity with a unit symbol, keeping the raw value and choosing an SI prefix
 * each time the value is set, so that text output shows the scaled value with the prefixed unit.
 * The generic layer parses text such as "2.5 kHz" back into a value and converts both ways. The
 * concrete classes supply their unit symbol and constructors.
 */
using System;
using System.Linq;

namespace SIUnit
{
    public abstract class SiUnitBase
    {
        public abstract string Unit { get; }

        decimal _value;

        public SiPrefix Prefix { get; private set; }

        public string PrefixedUnit => $"{Prefix?.Symbol}{Unit}";

        public decimal PrefixedValue
        {
            get
            {
                // A null prefix, as for zero or for magnitudes from 1 up to just below 1000,
                // becomes zero here, and the value is then returned unscaled. Otherwise the value
                // is divided by the prefix: 2500 with k gives 2500 / 1000 = 2.5.
                var prefixValue = Prefix?.ToDecimal() ?? decimal.Zero;
                return decimal.Zero == prefixValue ? Value : Value / prefixValue;
            }
        }

        public decimal Value
        {
            get => _value;
            set
            {
                // Prefix is only set here, so it is recomputed on every assignment and matches the
                // stored value.
                Prefix = SiPrefix.GetSuitablePrefix(value);
                _value = value;
            }
        }

        protected SiUnitBase() { }

        protected SiUnitBase(decimal v)
        {
            Value = v;
        }

        public override string ToString() => ToString(null);

        public string ToString(string format)
            => $"{PrefixedValue.ToString(format)} {PrefixedUnit}";

    }

    public abstract class SiUnitBase<T> : SiUnitBase
        where T : SiUnitBase, new()
    {
        protected SiUnitBase() { }
        protected SiUnitBase(decimal v) : base(v) { }

        /// <summary>
        /// Requires the unit to end the string with at least one character before it. Its first
        /// occurrence must be that ending one, so text containing the unit earlier is rejected. For
        /// "2.5 kHz", removing "Hz" leaves "2.5 k"; k matches a prefix, and 2.5 times 1000 gives
        /// 2500.
        /// </summary>
        public static T Parse(string s)
        {
            if (s == null) throw new ArgumentNullException(nameof(s));
            if (s.Length == 0) throw new ArgumentException(nameof(s));

            var ret = new T();

            var pos = s.IndexOf(ret.Unit);
            if (pos < 1 || pos != s.Length - ret.Unit.Length)
            {
                throw new ArgumentException(nameof(s));
            }

            s = s.Remove(pos);

            // Only the last remaining character is checked. "2.5 Hz" leaves "2.5 ", which ends in
            // a space, so there is no prefix and the trimmed "2.5" is parsed as is.
            var p = Array.Find(SiPrefix.Items, _p => _p.Symbol == s.Last());

            try
            {
                if (p == null)
                {
                    ret.Value = decimal.Parse(s.Trim());
                }
                else
                {
                    ret.Value = decimal.Parse(s.Remove(s.Length - 1).Trim()) * p.ToDecimal();
                }
            }
            catch (Exception)
            {
                // Any parse failure, including overflow when multiplying by the prefix, is
                // rethrown as ArgumentException.
                throw new ArgumentException(nameof(s));
            }

            return ret;
        }

        /// <summary>
        /// Formats through T's ToString, so Hertz applies its fixed format here.
        /// </summary>
        public static string Convert(decimal d)
        {
            var s = new T();
            s.Value = d;
            return s.ToString();
        }

        public static decimal Convert(string s)
            => Parse(s).Value;
    }

    public class Hertz : SiUnitBase<Hertz>
    {
        public override string Unit => "Hz";

        public Hertz() { }
        public Hertz(decimal value) : base(value) { }
        public Hertz(string s)
        {
            // Parsing builds a separate instance, and assigning its value here selects the prefix
            // again for this object.
            Value = Convert(s);
        }

        public override string ToString()
        {
            // Shows up to nine decimal places and drops trailing zeros.
            return ToString("0.#########");
        }
    }

    public class Second : SiUnitBase<Second>
    {
        public override string Unit => "s";
        public Second() { }
        public Second(decimal value) : base(value) { }
        public Second(string s)
        {
            Value = Convert(s);
        }
    }
}
