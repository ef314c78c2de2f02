/*
 * Three storage-device selector responses; None is explicitly zero.
 */
using Microsoft.Xna.Framework.GamerServices;

namespace StarCross
{
    public enum StorageDeviceSelectorEventResponse
    {
        None = 0,
        Prompt,
        Force,
    }
}
