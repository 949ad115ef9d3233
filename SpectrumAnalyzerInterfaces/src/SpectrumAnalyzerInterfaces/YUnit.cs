/*
 * Converts strings to YUnitType by matching enum names case-insensitively. Types and TypeNames are
 * filled once, from Enum.GetValues, when the class first loads. Parse throws on no match, while
 * TryParse and ParseOrDefault return default(YUnitType) instead.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SpectrumAnalyzerInterfaces {
    public static class YUnit {
        public static readonly IEnumerable<YUnitType> Types = (YUnitType[])Enum.GetValues(typeof(YUnitType));
        public static readonly IEnumerable<string> TypeNames;

        static YUnit() {
            List<YUnitType> tmp = new List<YUnitType>();
            tmp.AddRange(Types);
            YUnit.TypeNames = Array.ConvertAll(tmp.ToArray(), x => x.ToString());
        }

        private static YUnitType? ParseInner(string s) {
            foreach (var item in YUnit.Types) {
                // Compare with ignoreCase true uses the current culture. A null s never compares
                // equal to a name, so null falls to the default.
                if (0 == string.Compare(s, item.ToString(), true)) {
                    return item;
                }
            }
            return null;
        }

        public static YUnitType Parse(string s) {
            var tmp = ParseInner(s);
            if (!tmp.HasValue) {
                throw new ArgumentException(nameof(s));
            }
            return tmp.Value;
        }

        public static bool TryParse(string s,out YUnitType result) {
            var tmp = ParseInner(s);
            result = tmp.GetValueOrDefault();
            return tmp.HasValue;
        }

        public static YUnitType ParseOrDefault(string s) {
            return ParseInner(s).GetValueOrDefault();
        }
    }
}
