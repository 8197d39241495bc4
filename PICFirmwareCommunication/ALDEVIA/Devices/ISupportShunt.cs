/*
 * Shunt on/off state as a settable flag with a change event.
 */
using System;

namespace ALDEVIA.Devices
{
    public interface ISupportShunt
    {
        event EventHandler ShuntStateChanged;
        bool ShuntIsEnabled { get; set; }
    }
}
