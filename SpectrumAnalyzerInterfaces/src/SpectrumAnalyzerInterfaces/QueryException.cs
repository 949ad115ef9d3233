/*
 * An exception that carries only a message and no inner exception.
 */
using System;

namespace SpectrumAnalyzerInterfaces
{
    public class QueryException : Exception
    {
        public QueryException(string message) : base(message)
        {

        }
    }
}
