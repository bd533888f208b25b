namespace TalbeNia.View
{
    /// <summary>
    /// What a remote button asks RemoconController.ExecuteRemocon to set. Declared in TalbeNia.View
    /// so that RemoconView finds it before System.Action.
    /// </summary>
    public enum Action
    {
        ACMode,
        FanSpeed,
        ACTemp,
        Power,
        WaterPower,
        WaterMode,
        WaterTemp
    }
}
