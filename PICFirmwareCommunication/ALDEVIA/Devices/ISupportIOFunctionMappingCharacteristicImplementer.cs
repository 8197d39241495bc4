/*
 * Worker side of I/O function mapping: the same event, but the setter and getter take the lookup
 * table as an argument.
 */
using ALDEVIA.LookUpTables;
using System;
using System.Runtime.CompilerServices;

namespace ALDEVIA.Devices
{
    internal interface ISupportIOFunctionMappingCharacteristicImplementer
    {
        event EventHandler<IOFunctionMappingChangedEventArgs> IOFunctionMappingChanged;
        void SetIOFunction(int ioNumber, string functionName, CommonLookUpTable lut);
        string GetIOFunctionForIONumber(int ioNumber, CommonLookUpTable lut);

    }
}
