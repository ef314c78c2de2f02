#region Using Statements
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.GamerServices;
#endregion

namespace StarCross
{

    /// <summary>
    /// Storage Device Event Arguments.
    /// </summary>
    public class StorageDeviceEventArgs : EventArgs
    {
        /// <summary>
        /// Holds the selector response and keeps the enum's default value until it is set.
        /// </summary>
        public StorageDeviceSelectorEventResponse EventResponse { get; set; }
   }

    /// <summary>
    /// The GameScreen class will provide us with an event when the StorageDevice is
    /// actually selected or lost. This args object is used to exchange the response
    /// from the GameScreen class either wishing that we show the StorageDeviceSelector screen
    /// again when a StorageDevice is disconnected, or telling us that it is ok to prompt
    /// the user again for a new StorageDevice. It gets prodded in the GameScreen.
    /// </summary>
    public class StorageDevicePromptEventArgs : EventArgs
    {
        /// <summary>
        /// False by default, so a handler has to set it explicitly to ask for the device prompt
        /// again.
        /// </summary>
        public bool PromptForDevice { get; set; }
    }

}
