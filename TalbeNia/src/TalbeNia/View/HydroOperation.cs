namespace TalbeNia.View
{
    /// <summary>
    /// The hot water modes of the remote's water mode buttons; NoHydro highlights none of them.
    /// </summary>
    public enum HydroOperation
    {
        NoHydro,
        HydroForce,
        HydroSave,
        HydroNormal,
        HydroPower
    }
}
