namespace StarCross
{
    /// <summary>
    /// The storage device the game saves to. It is handed through the save, load and achievement
    /// calls as a parameter, which open their device through StorageDevice themselves.
    /// </summary>
    public class StorageDeviceManager
    {
    }
}
