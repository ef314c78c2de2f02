/*
 * Builds one support ability by searching a tab-separated table in Data/Database/Supports.txt for
 * the row whose first column equals the given name. It copies that row's columns into the fields.
 * The stat bonuses, the AP cost and the credit cost come from the file. The equipped and bought
 * flags are left false, and value is never set here.
 */
#region Using Statements
using System;
using System.Globalization;
using System.IO;
#endregion

namespace GartaTix
{
    public class SupportAbility
    {
        #region Fields

        public string name;
        public float value;
        public int cost;
        public int apCost;
        public bool isEquipped;
        public bool isBought;
        public string description;
        public float thrustUp;
        public float atkUp;
        public float defUp;
        public float reloadUp;
        public float ammoUp;
        public float rangeUp;
        public float radarUp;
        public float xpUp;
        public float creditUp;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Constructor for the SupportAbility class.
        /// </summary>
        /// <param name="filename">the name of the support ability.</param>
        public SupportAbility(string filename)
        {
            StreamReader reader = new StreamReader("Data/Database/Supports.txt");
            // Skips the header row so it is never matched as an ability name.
            reader.ReadLine();
            string[] temp = reader.ReadLine().Split('\t');
            // Linear search from the top of the file; if no row matches, ReadLine returns null at
            // the end of the file and Split throws.
            while (temp[0] != filename)
            {
                temp = reader.ReadLine().Split('\t');
            }
            reader.Close();
            name = temp[0];
            // Invariant culture makes decimal points and digits parse the same on every system
            // locale.
            apCost = int.Parse(temp[1], CultureInfo.InvariantCulture);
            thrustUp = float.Parse(temp[2], CultureInfo.InvariantCulture);
            atkUp = float.Parse(temp[3], CultureInfo.InvariantCulture);
            defUp = float.Parse(temp[4], CultureInfo.InvariantCulture);
            reloadUp = float.Parse(temp[5], CultureInfo.InvariantCulture);
            ammoUp = float.Parse(temp[6], CultureInfo.InvariantCulture);
            rangeUp = float.Parse(temp[7], CultureInfo.InvariantCulture);
            radarUp = float.Parse(temp[8], CultureInfo.InvariantCulture);
            xpUp = float.Parse(temp[9], CultureInfo.InvariantCulture);
            creditUp = float.Parse(temp[10], CultureInfo.InvariantCulture);
            cost = int.Parse(temp[11], CultureInfo.InvariantCulture);
            // Column 12 is the last one read, so every row needs at least 13 tab-separated columns
            // or this throws.
            description = temp[12];
        }
        #endregion Constructors
    }
}
