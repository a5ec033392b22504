namespace EvtaTro.Tools.Common.UI.Data
{
    /// <summary>
    /// Style of the constant line.
    /// </summary>
    public enum ConstantLineStyle
    {
        /// <summary>
        /// Regular style for constant line.
        /// </summary>
        Regular,

        /// <summary>
        /// Regular bold style for constant line.
        /// </summary>
        RegularBold,

        /// <summary>
        /// Large dash style for constant line.
        /// </summary>
        LargeDash,

        /// <summary>
        /// Small dash style for constant line.
        /// </summary>
        SmallDash,

        StandardDash = Regular, StandardDashBold = RegularBold, Dot = LargeDash, Thin = SmallDash,
        Solid = Regular, DashDot = RegularBold, Dashed = LargeDash, Dotted = SmallDash
    }
}
