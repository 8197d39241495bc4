/*
 * Declares the set-command result and two separate unit lists, one for TEDS units and one general,
 * each numbered by member position.
 */
namespace ALDEVIA.Devices
{
    /// <summary>
    /// OK is the first member, so it is also the default value of an unassigned SetCommandResult.
    /// </summary>
    internal enum SetCommandResult
    {
        OK,
        Fail
    }
    /// <summary>
    /// Members count up by position from K = 0 to Watts = 45. These numbers differ from
    /// UnitsOfMeasure, where K is 53, so a numeric cast between the two enums lands on the wrong
    /// unit.
    /// </summary>
    public enum TEDSUnitOfMeasureEnum
    {
        K,
        C,
        strain,
        microstrain,
        N,
        lb,
        kgf,
        m_s2,
        ga,
        Nm_radian,
        Nm,
        oz_in,
        Pa,
        psi,
        Kg,
        g,
        m,
        mm,
        inch,
        m_s,
        mph,
        fps,
        radians,
        degrees,
        radian_s,
        rpm,
        Hz,
        g_l,
        kg_m3,
        mole_m3,
        mole_l,
        m3_m3,
        l_l,
        kg_s,
        m3_s,
        m3_hr,
        gpm,
        cfm,
        l_min,
        RH,
        percent,
        Volts,
        Volts_rms,
        Amperes,
        Amperes_rms,
        Watts
    }
    /// <summary>
    /// Implicit values run from atm = 0 to mN = 63, so inserting or reordering a member renumbers
    /// every later one. Ohms and Undefined are pinned at 254 and 255, clear of that run.
    /// </summary>
    public enum UnitsOfMeasure
    {
        atm,
        bar,
        dyn,
        ft_H2O,
        ft_lb,
        gram,
        g_cm,
        g_mm,
        inch_H2O,
        inch_lb,
        inch_oz,
        k_dyn,
        kg,
        kg_cm,
        kg_cm_sq,
        kg_m,
        k_lb,
        k_N,
        k_Pa,
        k_P_si,
        lb,
        m_dyn,
        mm_Hg,
        m_Nm,
        M_Pa,
        MT,
        N,
        Ncm,
        Nm,
        Nmm,
        oz,
        psi,
        Pa,
        ST,                         //Force units

        mVV,                        //Output unit

        uA,
        mA,
        A,                          //Current units

        mm,
        cm,
        dm,
        m,
        km,
        inch,
        ft,
        yd,
        mi,                         //Length units

        ug,
        mg,
        LT,
        mbar,
        C,
        F,
        K,
        Ra,                         //Temperature units

        kNm,
        gm,                         //Unknown units

        nV,
        uV,
        mV,
        V,
        kV,                         //Voltage units

        none,
        mN,

        Ohms = 254,
        Undefined  = 255
    }
} 
