namespace TalbeNia.View
{
    /// <summary>
    /// The operation modes of the remote's mode and ventilation buttons. Declared in TalbeNia.View
    /// so that RemoconView finds it before TalbeNia.Controller.Operation, which it also imports.
    /// </summary>
    public enum Operation
    {
        AUTO,
        COOL,
        DRY,
        FAN,
        HEAT,
        AIRFRESH,
        AUTOVENT,
        EXCHANGEVENT,
        NORMALVENT,
        SLEEP
    }
}
