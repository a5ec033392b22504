/*
 * Instrument kinds numbered from zero, with Undefined at -1 and aliases sharing the FX and option
 * values.
 */
namespace Models
{
    public enum InstrumentType : int
    {
        FX, FX_OPTION, CFD, CFD_OPTION, CfdBasketSingle, FX_BARRIER_OPTION, FXD, Undefined = -1,
        CASH = FX, FXOption = FX_OPTION, FXO = FX_OPTION, CFDOption = CFD_OPTION
    }
}
