namespace TalbeNia.View
{
    /// <summary>
    /// The fan speeds of the remote's fan buttons.
    /// </summary>
    public enum FanSpeed
    {
        AUTO,
        HIGH,
        LOW,
        MIDDLE
    }
}
