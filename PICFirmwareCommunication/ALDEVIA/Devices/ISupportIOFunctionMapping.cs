/*
 * Public contract that maps an I/O number to a named function, with a settable lookup table and a
 * change event.
 */
using ALDEVIA.LookUpTables;
using System;

namespace ALDEVIA.Devices
{
    public interface ISupportIOFunctionMapping
    {
        event EventHandler<IOFunctionMappingChangedEventArgs> IOFunctionMappingChanged;
        CommonLookUpTable ioFunctionMappingLUT { get; set; }
        void SetIOFunction(int ioNumber, string functionName);
        string GetIOFunctionForIONumber(int ioNumber);

    }
}
