/*
 * Parameterless exception that TraceGraphBasic.Add throws when Param is unset.
 */
using System;

namespace SpectrumAnalyzerInterfaces {
    public class CommonSaParamNullException : Exception {
        public CommonSaParamNullException() : base() {

        }
    }
}
