/*
 * Tracks one mission: it loads the mission's settings from a tab-separated database row, advances
 * a play timer, checks win and loss conditions against the live map, and draws the mission HUD and
 * completion screen. The constructor sets success, failure and timeLimit. Update is then called
 * each frame to set the won and failed flags. Draw reads those flags and the timer fields that
 * Update fills in. The timer fields hold accumulated milliseconds, and both the SurviveForTime and
 * OverTimeLimit checks compare a seconds value derived from them against timeLimit.
 */
using System;
using System.Linq;
using System.IO;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace GartaTix {
    public class Mission {

        /// <summary>
        /// Win conditions; Update picks its completion check from this value and Draw picks its
        /// progress bar.
        /// </summary>
        public enum Success {KillAllEnemies, ReachAllWaypoints, DestroyAllTargets, KillBoss, SurviveForTime}
        /// <summary>
        /// Loss conditions; None adds no check beyond the player's own armor reaching zero.
        /// </summary>
        public enum Failure {None, AllAlliesDestroyed, AllyBossDestroyed, OverTimeLimit}

        public string name;
        public bool isVr;
        public int rewardCredits;
        public int currentPoints;
        public int difficulty;
        public string levelMap;
        public string timerString;
        public string[] enemies;
        public string[] numEnemies;
        public string[] allies;
        public string[] numAllies;
        public string[] bosses;
        public string[] numBosses;
        public string[] allyBosses;
        public string[] numAllyBosses;
        public string briefingAudio;
        public string[] briefing;
        public string openingScene;
        public string endingScene;
        public Success success;
        public Failure failure;
        /// <summary>
        /// seconds, minutes and hours all count elapsed milliseconds from UpdateTimer: seconds
        /// wraps every 60000, minutes every 3600000, and hours never wraps.
        /// </summary>
        public int seconds = 0;
        public int minutes = 0;
        public int hours = 0;
        /// <summary>
        /// Update only ever sets failed and won to true; nothing in this class sets them back to
        /// false.
        /// </summary>
        public bool failed = false;
        public bool won = false;
        public bool isActive = false;
        public int timeLimit;
        public int sector;
        public int rank;
        public string music;

        /// <summary>
        /// Builds a default mission with no database lookup; success and failure stay at their enum
        /// defaults, KillAllEnemies and None, and the unit lists stay null.
        /// </summary>
        public Mission() {
            name = "Starter Mission";
            levelMap = "StartSpace";
            rewardCredits = 100;
            difficulty = 1;
            briefing = new string[4];
        }

        /// <summary>
        /// Finds the row whose first column equals filename and copies its columns in order: name,
        /// map, scenes, four invariant-culture integers, success, failure, time limit, eight
        /// '#'-separated lists, music, briefing audio and briefing lines.
        /// </summary>
        public Mission(string filename) {
            using StreamReader reader = new StreamReader("Data/Database/Missions.txt");
            // Skips the header row so the loop compares only data rows.
            reader.ReadLine();
            string[] line = reader.ReadLine().Split('\t');
            // Stops at the first matching row; if none matches, ReadLine returns null at end of
            // file and the Split call throws a NullReferenceException.
            while (line[0] != filename) {
                line = reader.ReadLine().Split('\t');
            }
            this.name = line[0];
            this.levelMap = line[1];
            this.openingScene = line[2];
            this.endingScene = line[3];
            this.rewardCredits = int.Parse(line[4], System.Globalization.CultureInfo.InvariantCulture);
            this.difficulty = int.Parse(line[5], System.Globalization.CultureInfo.InvariantCulture);
            this.sector = int.Parse(line[6], System.Globalization.CultureInfo.InvariantCulture);
            this.rank = int.Parse(line[7], System.Globalization.CultureInfo.InvariantCulture);
            // Text matching none of the names below leaves success at KillAllEnemies, its default
            // value.
            string s = line[8];
            if (s == "KillAllEnemies") {
                success = Success.KillAllEnemies;
            }
            if (s == "DestroyAllTargets") {
                success = Success.DestroyAllTargets;
            }
            if (s == "ReachAllWaypoints") {
                success = Success.ReachAllWaypoints;
            }
            if (s == "KillBoss") {
                success = Success.KillBoss;
            }
            if (s == "SurviveForTime") {
                success = Success.SurviveForTime;
            }
            // Text matching none of the names below leaves failure at None.
            string f = line[9];
            if (f == "None") {
                failure = Failure.None;
            }
            if (f == "AllAlliesDestroyed") {
                failure = Failure.AllAlliesDestroyed;
            }
            if (f == "AllyBossDestroyed") {
                failure = Failure.AllyBossDestroyed;
            }
            if (f == "OverTimeLimit") {
                failure = Failure.OverTimeLimit;
            }
            // Update compares this against elapsed seconds, so a value of 90 ends the mission once
            // more than 90 seconds have passed.
            this.timeLimit = int.Parse(line[10]);
            // The unit lists and their counts are kept as raw strings; nothing here parses the
            // counts.
            this.enemies = line[11].Split('#');
            this.numEnemies = line[12].Split('#');
            this.allies = line[13].Split('#');
            this.numAllies = line[14].Split('#');
            this.bosses = line[15].Split('#');
            this.numBosses = line[16].Split('#');
            this.allyBosses = line[17].Split('#');
            this.numAllyBosses = line[18].Split('#');
            this.music = line[19];
            this.briefingAudio = line[20];
            briefing = line[21].Split('#');
        }

        /// <summary>
        /// Called once per frame; the timer advances only until won is set, which freezes the clock
        /// shown on the completion screen.
        /// </summary>
        public void Update(GameTime gametime, PlayerIndex pIndex, Ship player, Map map) {
            if (!won) {
            timerString = UpdateTimer(gametime);
            }
            // The player's armor reaching zero fails every mission, whatever its failure type.
            if (player.armor <= 0) {
                failed = true;
            }

            #region MissionCompleted
            if (this.success == Success.KillAllEnemies &&
                map.ships.Count<=0)
            {
                won = true;
            }
            if (this.success == Success.ReachAllWaypoints &&
                map.wayPoints.Count <= 0)
            {
                won = true;
            }
            // Targets are tracked through the map's waypoint list, the same list that
            // ReachAllWaypoints uses.
            if (this.success == Success.DestroyAllTargets &&
                map.wayPoints.Count <= 0)
            {
                won = true;
            }
            // The mission is won only when no ship in map.ships has isBoss set, which also holds
            // when the list is empty.
            if (this.success == Success.KillBoss) {
                bool noBossLeft = true;
                foreach(EnemyShip e in map.ships) {
                    if(e.isBoss)
                        noBossLeft=false;
                }
                if(noBossLeft)
                    won=true;
            }
            // minutes holds the milliseconds within the current hour, so minutes/1000 is elapsed
            // seconds; with timeLimit 90, after 91000 ms it gives 91 > 90 and the mission is won.
            // Because minutes wraps at 3600000, the value never exceeds 3599.
            if (this.success == Success.SurviveForTime &&
                this.minutes/1000 >this.timeLimit)
            {
                won = true;
            }
            // SurviveForTime also completes early once both the enemy ship list and the waypoint
            // list are empty.
            if (this.success == Success.SurviveForTime &&
                map.ships.Count <= 0 &&
                map.wayPoints.Count <= 0)
            {
                won = true;
            }
            #endregion
            #region MissionFailed
            if (this.failure == Failure.AllAlliesDestroyed &&
                map.allyShips.Count <= 0)
            {
                failed = true;
            }
            // The mission fails when no ally ship has isBoss set, including when allyShips is
            // empty.
            if (this.failure == Failure.AllyBossDestroyed) {
                bool noBossLeft = true;
                foreach(FriendlyShip e in map.allyShips) {
                    if(e.isBoss)
                        noBossLeft=false;
                }
                if(noBossLeft)
                    failed=true;
            }
            // Uses the same seconds test as SurviveForTime, so the same elapsed time marks a win
            // for one condition and a loss for the other.
            if (this.failure == Failure.OverTimeLimit &&
                this.minutes/1000 > this.timeLimit)
            {
                failed = true;
            }
            #endregion
        }

        /// <summary>
        /// Draws the timer box, then one 400-pixel progress bar per active success or failure
        /// condition, stacked 32 pixels apart by i. It then draws the start banner, and the
        /// completion screen once won is set.
        /// </summary>
        public void Draw(SpriteBatch batch, SpaceAdventure.Font font, SpaceAdventure.System system, int score, Texture2D boundary, bool started, Color menuColor, Camera camera, GraphicsDevice device, Ship player, Map map) {
            batch.Draw(boundary, new Rectangle(64, 96, 128, 32), new Color(255, 255, 255, 100));
            batch.Draw(system.borderTex, new Rectangle(56, 96, 144, 32), Color.White);
            font.Draw(batch, font.small, timerString ?? "", new Vector2(74, 100), Color.White);
            
            // Stored so that the completion screen's point and total lines use the latest score.
            this.currentPoints = score;
            batch.Draw(boundary, new Rectangle(64, 128, 128, 32), new Color(255, 255, 255, 100));
            batch.Draw(system.borderTex, new Rectangle(56, 128, 144, 32), Color.White);

            int barLength = 0;//filled length of the current bar
            int shieldLength = 0;//filled length of the shield bar
            int i = 0;//row counter for the stacked bars
            // If several bosses exist, the last one in the list sets the bar; with none left, both
            // lengths stay 0 and only the empty background shows.
            if (success == Success.KillBoss) {
                foreach(EnemyShip n in map.ships) {
                        if(n.isBoss) {
                            // The fill is proportional to remaining armor: maxArmor 200 with armor
                            // 50 gives 400/200*50 = 100 pixels.
                            barLength = (int)(400f / n.maxArmor * n.armor);
                            shieldLength = (int)(400f / n.maxShields * n.shields);
                        }
                }
                batch.Draw(boundary, new Rectangle(224, 96 + 32*i, 400, 32), new Color(200, 150, 150));
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, barLength, 32), new Color(200, 50, 50));
                // The shield fill is drawn over the armor fill on the same row, so the armor
                // colour shows only where armor extends past the shield.
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, shieldLength, 32), new Color(50, 50, 200));
                batch.Draw(system.borderTex, new Rectangle(216, 96 + 32 * i, 416, 32), Color.White);
                font.Draw(batch, font.medium, "Boss: ", new Vector2(224, 96 + 48 * i), Color.White);
                i++;
            }

            if (success == Success.DestroyAllTargets || success == Success.ReachAllWaypoints) {
                // Shows the remaining waypoints: maxWayPoints 8 with 3 left gives 400/8*3 = 150
                // pixels.
                barLength = (int)(400f / map.maxWayPoints * map.wayPoints.Count);
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, 400, 32), new Color(150, 150, 200));
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, barLength, 32), new Color(50, 50, 200));
                batch.Draw(system.borderTex, new Rectangle(216, 96 + 32 * i, 416, 32), Color.White);
                font.Draw(batch, font.medium, "Targets: " + map.wayPoints.Count, new Vector2(224, 96 + 32 * i), Color.White);
                i++;
            }

            if (success == Success.KillAllEnemies) {
                barLength = (int)(400f / map.maxEnemies * map.ships.Count);
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, 400, 32), new Color(200, 150, 150));
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, barLength, 32), new Color(200, 50, 50));
                batch.Draw(system.borderTex, new Rectangle(216, 96 + 32 * i, 416, 32), Color.White);
                font.Draw(batch, font.medium, "Threats: " + map.ships.Count, new Vector2(224, 96 + 32 * i), Color.White);
                i++;
            }

            if (success == Success.SurviveForTime) {
                // Evaluated left to right in float: timeLimit 120 and minutes 30000 give
                // 400/120*30000/1000 = 100 pixels. Once the limit passes, the value is clamped to
                // 400.
                barLength = (int)(400f / timeLimit * minutes/1000);
                if (barLength >= 400)
                    barLength = 400;
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, 400, 32), new Color(200, 150, 200));
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, barLength, 32), new Color(200, 50, 200));
                batch.Draw(system.borderTex, new Rectangle(216, 96 + 32 * i, 416, 32), Color.White);
                font.Draw(batch, font.medium, "Survive: ", new Vector2(224, 96 + 32 * i), Color.White);
                i++;
            }

            if (failure == Failure.OverTimeLimit) {
                // Uses the same fill as the survive bar, so the bar grows with elapsed time.
                barLength = (int)(400f / timeLimit * minutes / 1000);
                if (barLength >= 400)
                    barLength = 400;
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, 400, 32), new Color(200, 200, 150));
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, barLength, 32), new Color(200, 200, 50));
                batch.Draw(system.borderTex, new Rectangle(216, 96 + 32 * i, 416, 32), Color.White);
                font.Draw(batch, font.medium, "Time Remaining: ", new Vector2(224, 96 + 32 * i), Color.White);
                i++;
            }

            if (failure == Failure.AllyBossDestroyed) {
                foreach (FriendlyShip n in map.allyShips) {
                    if (n.isBoss) {
                        barLength = (int)(400f / n.maxArmor * n.armor);
                        shieldLength = (int)(400f / n.maxShields * n.shields);
                    }
                }
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, 400, 32), new Color(150, 200, 150));
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, barLength, 32), new Color(50, 200, 50));
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, shieldLength, 32), new Color(50, 50, 200));
                batch.Draw(system.borderTex, new Rectangle(216, 96 + 32 * i, 416, 32), Color.White);
                font.Draw(batch, font.medium, "Ally: ", new Vector2(224, 96 + 32 * i), Color.White);
                i++;
            }

            if (failure == Failure.AllAlliesDestroyed) {
                // The fill is proportional to surviving allies: maxAllies 5 with 2 left gives 160
                // pixels.
                barLength = (int)(400f / map.maxAllies * map.allyShips.Count);
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, 400, 32), new Color(200, 150, 150));
                batch.Draw(boundary, new Rectangle(224, 96 + 32 * i, barLength, 32), new Color(50, 200, 50));
                batch.Draw(system.borderTex, new Rectangle(216, 96 + 32 * i, 416, 32), Color.White);
                font.Draw(batch, font.medium, "Allies: " , new Vector2(224, 96 + 32 * i), Color.White);
                i++;
            }

            if (!won) {
                // hours counts total timed milliseconds, so the banner shows for the first 8000 ms
                // of timed play.
                if (started && hours <= 8000) {
                    font.Draw(batch, font.xLarge, "Mission Start", new Vector2(192, 192));
                    // Prints the name of the success enum value, such as KillBoss.
                    font.Draw(batch, font.large, success+"", new Vector2(192, 256));
                }
            }
            if (won) {
                batch.Draw(system.windowTex, new Rectangle(0, 0, 800, 600), menuColor);
                font.Draw(batch, font.large, "Mission Complete!", new Vector2(224, 96));
                // VR missions award half the credits by integer division, so a reward of 101 shows
                // 50.
                if(!isVr) {
                    font.Draw(batch, font.medium, "Credits Awarded: " + rewardCredits, new Vector2(256, 160));
                    font.Draw(batch, font.medium, "Points Earned: " + currentPoints, new Vector2(256, 192));
                    font.Draw(batch, font.medium, "Total Credits Earned: " + (currentPoints + rewardCredits), new Vector2(256, 256));
                }
                else {
                    font.Draw(batch, font.medium, "Credits Awarded: " + rewardCredits/2, new Vector2(256, 160));
                    font.Draw(batch, font.medium, "Points Earned: " + currentPoints, new Vector2(256, 192));
                    font.Draw(batch, font.medium, "Total Credits Earned: " + (currentPoints + rewardCredits/2), new Vector2(256, 256));
                }
                font.Draw(batch, font.medium, "Press Enter To Finish", new Vector2(224, 320));
            }
        }

        /// <summary>
        /// Adds this frame's elapsed milliseconds to all three counters and formats minutes and
        /// seconds as two-digit MM:SS. After 754000 ms, minutes/60000 gives 12 and seconds holds
        /// 34000, which yields "12:34".
        /// </summary>
        public String UpdateTimer(GameTime gametime) {

            string str = "";

            // The cast drops the fractional milliseconds of each frame.
            seconds += (int)gametime.ElapsedGameTime.TotalMilliseconds;
            // Only one subtraction is made, so this keeps seconds below 60000 only while each
            // frame adds less than 60000 ms.
            if (seconds >= 60000) {
                seconds -= 60000;
            }
            minutes += (int)gametime.ElapsedGameTime.TotalMilliseconds;
            if (minutes >= 3600000) {
                minutes -= 3600000;
            }
            hours += (int)gametime.ElapsedGameTime.TotalMilliseconds;

            // Minute values of 60 or more cannot appear because minutes wraps at one hour, so the
            // display returns to 00:00 after 59:59.
            if (minutes / 60000 < 10)
                str += "0" + (minutes / 60000);
            else
                str += "" + (minutes / 60000);
            str += ":";
            if (seconds / 1000 < 10)
                str += "0" + (seconds / 1000);
            else
                str += "" + (seconds / 1000);

            return str;
        }
    }
}
