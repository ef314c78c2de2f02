// Stand-in for XNA's GamerServices Guide (Xbox marketplace and sign-in), which can't be had here.
// It holds only what the game calls, in trial mode: there is no store and no sign-in service, so
// nothing is bought, nobody signs in, and the trial state is left as it is.
using System;

namespace Microsoft.Xna.Framework.GamerServices
{
    public static class Guide
    {
        public static void ShowMarketplace(PlayerIndex player)
        {
            Console.Error.WriteLine("Marketplace for " + player + ": no store here, nothing bought.");
        }

        public static void ShowSignIn(int paneCount, bool onlineOnly)
        {
            Console.Error.WriteLine("Sign-in: no sign-in service here.");
        }
    }
}
