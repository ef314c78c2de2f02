/*
 * Holds the state of one map square: terrain layers (background, relief, vegetation), a river
 * value per border, four fortification levels, eight road levels, single improvement levels, a
 * village and a visibility value. Read-only properties turn these fields into display text, a
 * colour for the global view, a land/water test and the village culture and level.
 * GetMousePosition maps a point inside the square to one of the four border positions, and
 * BorderTypeText uses such a position to index the river array. CleanDeleted reads the static
 * deletion state in Rules and shifts every stored level so it stays aligned after a rules entry is
 * removed.
 */
namespace BELLERO.Map
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Serializable lets the runtime serializer write every public field; they are all enums,
    /// ushorts or arrays of them, so reordering enum members changes what stored values mean.
    /// </summary>
    [Serializable]
    public class CSquare
    {
        /// <summary>
        /// None is the last member and has no case of its own in BackgroundText or GlobalViewColor,
        /// so it falls to their defaults: the text "Outside" and black.
        /// </summary>
        public enum eBackground
        {
            Outside,
            Grassland,
            Desert,
            Plain,
            Tundra,
            Coast,
            Sea,
            Ocean,
            None
        }

        /// <summary>
        /// Values 0 to 3 index the four-element river array in BorderTypeText: SouthWest 0,
        /// NorthWest 1, SouthEast 2, NorthEast 3.
        /// </summary>
        public enum eBorderPosition
        {
            SouthWest,
            NorthWest,
            SouthEast,
            NorthEast
        }

        /// <summary>
        /// None is flat ground, which ReliefText shows as "Flat"; Outside is a separate value and
        /// is not the default.
        /// </summary>
        public enum eRelief
        {
            Outside,
            None,
            Hill,
            Mountain,
            HighMountain,
            Volcano
        }

        public enum eRiver
        {
            None,
            MinorRiver,
            MajorRiver,
            Delta
        }

        public enum eVegetation
        {
            Outside,
            None,
            Forest,
            PineForest,
            Jungle,
            Marsh,
            Swamp
        }

        /// <summary>
        /// Five cultures with four levels each, listed culture by culture; the culture properties
        /// and VillageLevel test each member by name, so any new member must be added to them as
        /// well.
        /// </summary>
        public enum eVillages
        {
            None,
            AmericanLevel1,
            AmericanLevel2,
            AmericanLevel3,
            AmericanLevel4,
            ArabLevel1,
            ArabLevel2,
            ArabLevel3,
            ArabLevel4,
            AsianLevel1,
            AsianLevel2,
            AsianLevel3,
            AsianLevel4,
            EuropeanLevel1,
            EuropeanLevel2,
            EuropeanLevel3,
            EuropeanLevel4,
            MediterraneanLevel1,
            MediterraneanLevel2,
            MediterraneanLevel3,
            MediterraneanLevel4
        }

        public enum eVisibility
        {
            Unknown,
            Unseen,
            Seen
        }

        /// <summary>
        /// A new square starts as flat, bare sea: background Sea, relief None, vegetation None.
        /// </summary>
        public eBackground background = eBackground.Sea;

        public eRelief relief = eRelief.None;

        public eVegetation vegetation = eVegetation.None;

        /// <summary>
        /// River value per border, indexed by eBorderPosition as BorderTypeText does; the
        /// constructor and BorderTypeText both assume exactly four slots.
        /// </summary>
        public eRiver[] river = new eRiver[4];

        /// <summary>
        /// Four fortification levels, each cleaned slot by slot in CleanDeleted against
        /// Rules.DeletedFortificationLevel.
        /// </summary>
        public ushort[] fortificationLevel = new ushort[4];

        /// <summary>
        /// Single improvement levels; 0 is kept as is by CleanDeleted, and other values are 1-based
        /// rule entries shifted there.
        /// </summary>
        public ushort farmingLevel;

        public ushort colonyLevel;

        public ushort mineLevel;

        public ushort plateformLevel;

        public ushort outpostLevel;

        public ushort fortressLevel;

        public ushort airbaseLevel;

        public ushort harbourLevel;

        /// <summary>
        /// Eight road slots, one per CIsoLibrary.Direction (N to NW), indexed by the direction's
        /// value.
        /// </summary>
        public ushort[] roads = new ushort[8];

        public eVillages village = eVillages.None;

        /// <summary>
        /// New squares start fully visible rather than Unknown.
        /// </summary>
        public eVisibility visibility = eVisibility.Seen;

        /// <summary>
        /// Sets every river border to None and every fortification, road and improvement level to
        /// 0, so a new square has no river, roads or buildings.
        /// </summary>
        public CSquare()
        {
            for (int border = 0; border < 4; border++)
            {
                this.river[border] = eRiver.None;
                this.fortificationLevel[border] = 0;
            }
            for (int road = 0; road < 8; road++)
            {
                this.roads[road] = 0;
            }
            this.farmingLevel = 0;
            this.colonyLevel = 0;
            this.mineLevel = 0;
            this.plateformLevel = 0;
            this.outpostLevel = 0;
            this.fortressLevel = 0;
            this.airbaseLevel = 0;
            this.harbourLevel = 0;
        }

        /// <summary>
        /// Each culture property is true only for that culture's four level members; all five are
        /// false when village is None.
        /// </summary>
        public bool AmericanVillage
        {
            get
            {
                return (this.village == eVillages.AmericanLevel1) || (this.village == eVillages.AmericanLevel2) || (this.village == eVillages.AmericanLevel3) || (this.village == eVillages.AmericanLevel4);
            }
        }

        public bool ArabVillage
        {
            get
            {
                return (this.village == eVillages.ArabLevel1) || (this.village == eVillages.ArabLevel2) || (this.village == eVillages.ArabLevel3) || (this.village == eVillages.ArabLevel4);
            }
        }

        public bool AsianVillage
        {
            get
            {
                return (this.village == eVillages.AsianLevel1) || (this.village == eVillages.AsianLevel2) || (this.village == eVillages.AsianLevel3) || (this.village == eVillages.AsianLevel4);
            }
        }

        public bool EuropeanVillage
        {
            get
            {
                return (this.village == eVillages.EuropeanLevel1) || (this.village == eVillages.EuropeanLevel2) || (this.village == eVillages.EuropeanLevel3) || (this.village == eVillages.EuropeanLevel4);
            }
        }

        public bool MediterraneanVillage
        {
            get
            {
                return (this.village == eVillages.MediterraneanLevel1) || (this.village == eVillages.MediterraneanLevel2) || (this.village == eVillages.MediterraneanLevel3) || (this.village == eVillages.MediterraneanLevel4);
            }
        }

        /// <summary>
        /// Matches levels 1 to 3 across all five cultures and returns 4 for any other value; for
        /// example EuropeanLevel2 fails the first test, passes the second and yields 2.
        /// </summary>
        public int VillageLevel
        {
            get
            {
                if ((this.village == eVillages.AmericanLevel1) || (this.village == eVillages.ArabLevel1) || (this.village == eVillages.AsianLevel1) || (this.village == eVillages.EuropeanLevel1) || (this.village == eVillages.MediterraneanLevel1))
                {
                    return 1;
                }
                if ((this.village == eVillages.AmericanLevel2) || (this.village == eVillages.ArabLevel2) || (this.village == eVillages.AsianLevel2) || (this.village == eVillages.EuropeanLevel2) || (this.village == eVillages.MediterraneanLevel2))
                {
                    return 2;
                }
                if ((this.village == eVillages.AmericanLevel3) || (this.village == eVillages.ArabLevel3) || (this.village == eVillages.AsianLevel3) || (this.village == eVillages.EuropeanLevel3) || (this.village == eVillages.MediterraneanLevel3))
                {
                    return 3;
                }
                return 4;
            }
        }

        /// <summary>
        /// Only Coast, Sea and Ocean count as water; every other background, Outside and None
        /// included, reads as land.
        /// </summary>
        public bool Land
        {
            get
            {
                return (this.background != eBackground.Coast) && (this.background != eBackground.Sea) && (this.background != eBackground.Ocean);
            }
        }

        public string BackgroundText
        {
            get
            {
                string backgroundName = "";
                switch (this.background)
                {
                    case eBackground.Outside:
                        backgroundName = "Outside";
                        break;
                    case eBackground.Grassland:
                        backgroundName = "Grassland";
                        break;
                    case eBackground.Desert:
                        backgroundName = "Desert";
                        break;
                    case eBackground.Plain:
                        backgroundName = "Plain";
                        break;
                    case eBackground.Tundra:
                        backgroundName = "Tundra";
                        break;
                    case eBackground.Coast:
                        backgroundName = "Coast";
                        break;
                    case eBackground.Sea:
                        backgroundName = "Sea";
                        break;
                    case eBackground.Ocean:
                        backgroundName = "Ocean";
                        break;
                    // None and any undefined background value read "Outside".
                    default:
                        backgroundName = "Outside";
                        break;
                }
                return backgroundName;
            }
        }

        /// <summary>
        /// An unknown value reads "Outside".
        /// </summary>
        public string BorderTypeText(eBorderPosition borderPosition)
        {
            // The border position's enum value picks the river slot, so NorthEast reads river[3]
            // and SouthWest reads river[0].
            switch (this.river[(int)borderPosition])
            {
                case eRiver.None:
                    return "None";
                case eRiver.MinorRiver:
                    return "Minor river";
                case eRiver.MajorRiver:
                    return "Major river";
                case eRiver.Delta:
                    return "Delta";
            }
            return "Outside";
        }

        /// <summary>
        /// Picks one colour per square for the global view: the background chooses the branch, then
        /// relief is tested before vegetation, so a Grassland Hill with Jungle is Olive rather than
        /// DarkGreen. Volcano is red on every land background; water and Outside ignore relief and
        /// vegetation.
        /// </summary>
        public Color GlobalViewColor
        {
            get
            {
                switch (this.background)
                {
                    case eBackground.Outside:
                        return Color.Black;
                    case eBackground.Grassland:
                        if (this.relief == eRelief.Hill)
                        {
                            return Color.Olive;
                        }
                        if (this.relief == eRelief.Mountain)
                        {
                            return Color.LightGray;
                        }
                        if (this.relief == eRelief.HighMountain)
                        {
                            return Color.White;
                        }
                        if (this.relief == eRelief.Volcano)
                        {
                            return Color.Red;
                        }
                        // Vegetation only matters on flat Grassland; Outside or undefined
                        // vegetation falls through to DarkGreen.
                        if (this.vegetation == eVegetation.None)
                        {
                            return Color.YellowGreen;
                        }
                        if (this.vegetation == eVegetation.Forest)
                        {
                            return Color.ForestGreen;
                        }
                        if (this.vegetation == eVegetation.PineForest)
                        {
                            return Color.DarkOliveGreen;
                        }
                        if (this.vegetation == eVegetation.Jungle)
                        {
                            return Color.DarkGreen;
                        }
                        if (this.vegetation == eVegetation.Marsh)
                        {
                            return Color.Teal;
                        }
                        if (this.vegetation == eVegetation.Swamp)
                        {
                            return Color.CadetBlue;
                        }
                        return Color.DarkGreen;
                    // Desert never checks vegetation, so every flat desert is PaleGoldenrod
                    // whatever grows on it.
                    case eBackground.Desert:
                        if (this.relief == eRelief.Hill)
                        {
                            return Color.Yellow;
                        }
                        if (this.relief == eRelief.Mountain)
                        {
                            return Color.Gold;
                        }
                        if (this.relief == eRelief.HighMountain)
                        {
                            return Color.Goldenrod;
                        }
                        if (this.relief == eRelief.Volcano)
                        {
                            return Color.Red;
                        }
                        return Color.PaleGoldenrod;
                    case eBackground.Plain:
                        if (this.relief == eRelief.Hill)
                        {
                            return Color.Peru;
                        }
                        if (this.relief == eRelief.Mountain)
                        {
                            return Color.Chocolate;
                        }
                        if (this.relief == eRelief.HighMountain)
                        {
                            return Color.White;
                        }
                        if (this.relief == eRelief.Volcano)
                        {
                            return Color.Red;
                        }
                        // Flat Plain: no vegetation is SandyBrown, Forest is ForestGreen, and
                        // every other vegetation, Jungle and Marsh included, falls to
                        // DarkOliveGreen.
                        if (this.vegetation == eVegetation.None)
                        {
                            return Color.SandyBrown;
                        }
                        if (this.vegetation == eVegetation.Forest)
                        {
                            return Color.ForestGreen;
                        }
                        return Color.DarkOliveGreen;
                    case eBackground.Tundra:
                        if (this.relief == eRelief.Hill)
                        {
                            return Color.LightCyan;
                        }
                        if (this.relief == eRelief.Mountain)
                        {
                            return Color.PaleTurquoise;
                        }
                        if (this.relief == eRelief.HighMountain)
                        {
                            return Color.Cyan;
                        }
                        if (this.relief == eRelief.Volcano)
                        {
                            return Color.Red;
                        }
                        // Flat Tundra uses the same vegetation split as Plain, with Azure for bare
                        // ground.
                        if (this.vegetation == eVegetation.None)
                        {
                            return Color.Azure;
                        }
                        if (this.vegetation == eVegetation.Forest)
                        {
                            return Color.ForestGreen;
                        }
                        return Color.DarkOliveGreen;
                    case eBackground.Coast:
                        return Color.SkyBlue;
                    case eBackground.Sea:
                        return Color.CornflowerBlue;
                    case eBackground.Ocean:
                        return Color.MediumBlue;
                    // None and undefined backgrounds draw black like Outside.
                    default:
                        return Color.Black;
                }
            }
        }

        /// <summary>
        /// Splits the square at SquareHalfWidth and SquareHalfHeight, with y growing southward as
        /// the North tests show: left-top is NorthWest, right-top NorthEast, right-bottom
        /// SouthEast. Everything else, the bottom-left quadrant and any point exactly on a centre
        /// line, returns SouthWest; for example localX equal to SquareHalfWidth gives SouthWest
        /// whatever localY is.
        /// </summary>
        public eBorderPosition GetMousePosition(int localX, int localY)
        {
            if (localX < CIsoLibrary.SquareHalfWidth)
            {
                if (localY < CIsoLibrary.SquareHalfHeight)
                {
                    return eBorderPosition.NorthWest;
                }
            }
            if (localX > CIsoLibrary.SquareHalfWidth)
            {
                if (localY < CIsoLibrary.SquareHalfHeight)
                {
                    return eBorderPosition.NorthEast;
                }
                if (localY > CIsoLibrary.SquareHalfHeight)
                {
                    return eBorderPosition.SouthEast;
                }
            }
            return eBorderPosition.SouthWest;
        }

        public string ReliefText
        {
            get
            {
                string reliefName = "";
                switch (this.relief)
                {
                    case eRelief.Outside:
                        reliefName = "Outside";
                        break;
                    // Relief None is shown as "Flat", not "None".
                    case eRelief.None:
                        reliefName = "Flat";
                        break;
                    case eRelief.Hill:
                        reliefName = "Hill";
                        break;
                    case eRelief.Mountain:
                        reliefName = "Mountain";
                        break;
                    case eRelief.HighMountain:
                        reliefName = "High Mountain";
                        break;
                    case eRelief.Volcano:
                        reliefName = "Volcano";
                        break;
                    // Undefined relief values read "Outside".
                    default:
                        reliefName = "Outside";
                        break;
                }
                return reliefName;
            }
        }

        public string VegetationText
        {
            get
            {
                string vegetationName = "";
                switch (this.vegetation)
                {
                    case eVegetation.Outside:
                        vegetationName = "Outside";
                        break;
                    case eVegetation.None:
                        vegetationName = "None";
                        break;
                    case eVegetation.Forest:
                        vegetationName = "Forest";
                        break;
                    case eVegetation.PineForest:
                        vegetationName = "Pine forest";
                        break;
                    case eVegetation.Jungle:
                        vegetationName = "Jungle";
                        break;
                    case eVegetation.Marsh:
                        vegetationName = "Marsh";
                        break;
                    case eVegetation.Swamp:
                        vegetationName = "Swamp";
                        break;
                    // Undefined vegetation values read "Outside".
                    default:
                        vegetationName = "Outside";
                        break;
                }
                return vegetationName;
            }
        }

        /// <summary>
        /// Applies a level deletion made in the rules (Rules.ItemDeleted, Rules.Deleted...Level,
        /// 1-based): a level equal to the deleted one becomes 0 and a higher one drops by 1, so each
        /// level still names the same rule entry.
        /// </summary>
        public void CleanDeleted()
        {
            // Nothing is shifted unless Rules records a deletion; the Deleted...Level fields are
            // read as they stand, so they must be set before this is called.
            if (!Rules.ItemDeleted)
            {
                return;
            }
            for (int border = 0; border < 4; border++)
            {
                this.fortificationLevel[border] = CleanLevel(this.fortificationLevel[border], Rules.DeletedFortificationLevel);
            }
            // All eight road directions are shifted against the one DeletedRoadLevel.
            for (int road = 0; road < 8; road++)
            {
                this.roads[road] = CleanLevel(this.roads[road], Rules.DeletedRoadLevel);
            }
            this.farmingLevel = CleanLevel(this.farmingLevel, Rules.DeletedFarmLevel);
            this.colonyLevel = CleanLevel(this.colonyLevel, Rules.DeletedColonyLevel);
            this.mineLevel = CleanLevel(this.mineLevel, Rules.DeletedMineLevel);
            this.plateformLevel = CleanLevel(this.plateformLevel, Rules.DeletedPlateformLevel);
            this.outpostLevel = CleanLevel(this.outpostLevel, Rules.DeletedOutpostLevel);
            this.fortressLevel = CleanLevel(this.fortressLevel, Rules.DeletedFortressLevel);
            this.airbaseLevel = CleanLevel(this.airbaseLevel, Rules.DeletedAirbaseLevel);
            this.harbourLevel = CleanLevel(this.harbourLevel, Rules.DeletedHarbourLevel);
        }

        /// <summary>
        /// A deletedLevel of 0 means nothing of this kind was deleted. Levels below the deleted
        /// one, 0 included, are kept. Example with deletedLevel 2: level 1 stays 1, level 2 becomes
        /// 0, level 3 becomes 2.
        /// </summary>
        private static ushort CleanLevel(ushort level, int deletedLevel)
        {
            if (deletedLevel == 0 || level < deletedLevel)
            {
                return level;
            }
            return level == deletedLevel ? (ushort)0 : (ushort)(level - 1);
        }
    }
}
