/*
 * Sorts level sprites into two sprite batch nodes that share one sprite sheet, and maps plain
 * image paths to frame names in that sheet. Constructing a BatchNodeLayer reads the playing level,
 * fills the shared name map, registers the sheet's plist texture with CacheManager, and adds a
 * back and a front batch node to the given GameContents. After that, the static AddNode,
 * IsInSpriteSheet and GetFrameName calls read that shared state. ClearCurrentTexture drops the
 * batch nodes and the map so that the next level can build its own.
 */
using System.Collections.Generic;
using Cocos2D;
using Microsoft.Xna.Framework;
using Box2D.Dynamics;
using Box2D.Collision;
using Box2D.Common;

namespace Alien
{
    public class BatchNodeLayer 
    {
        /// <summary>
        /// Static and shared by every instance; it stays null until a constructor runs for a level
        /// that has map entries, and becomes null again after ClearCurrentTexture.
        /// </summary>
        private static CCSpriteBatchNode BatchNodeBack;
        private static CCSpriteBatchNode BatchNodeFront;

        /// <summary>
        /// Sends a node to the back batch when its depth is below the front batch's own depth, and
        /// to the front batch otherwise. For example, a depth equal to
        /// Constants.DepthBatchNodeFrameFront goes to the front batch. The depth also becomes the
        /// node's z-order inside that batch. A batch node must already exist here; otherwise the
        /// AddChild call runs on a null field.
        /// </summary>
        public static void AddNode(CCNode node, int depth)
        {
            if (depth < Constants.DepthBatchNodeFrameFront)
            {
                BatchNodeBack.AddChild(node, depth);
            }
            else
            {
                BatchNodeFront.AddChild(node, depth);
            }
        }
        /// <summary>
        /// True only when the image path is a key in the current level's map; TryGetValue leaves
        /// val null for a missing key, so an unknown path, or any path after ClearCurrentTexture,
        /// gives false.
        /// </summary>
        public static bool IsInSpriteSheet(string imagename)
        {
            string val = null;
            BatchSpriteNames.TryGetValue(imagename, out val);
            return val != null;
        }
        /// <summary>
        /// Returns the frame name that the sprite sheet uses for an image path, such as
        /// "Ice/platform1.png" to "ICE-platform1.png", or null when the path is not in the current
        /// level's map.
        /// </summary>
        public static string GetFrameName(string imagename)
        {
            string val = null;
            BatchSpriteNames.TryGetValue(imagename, out val);
            return val;
        }
        public static string PListPath { get; set; }
        /// <summary>
        /// Resets the shared batch state and the sheet registration. The plist is removed before
        /// SpriteSheet is emptied, because its path is built from SpriteSheet. SpriteSheet is an
        /// instance field, so only the instance that loaded the sheet builds the matching path.
        /// </summary>
        public void ClearCurrentTexture()
        {
            BatchNodeBack = null;
            BatchNodeFront = null;
            CacheManager.RemovePList(SpriteAnimationHelper.GetPListPath(SpriteSheet, SpriteSheet));
            BatchSpriteNames = new Dictionary<string, string>();
            SpriteSheet = "";
        }

        /// <summary>
        /// Names the sprite sheet that is used both as the folder and as the file name when the
        /// texture and plist paths are built; it stays empty for a level with no case below.
        /// </summary>
        string SpriteSheet = "";
        public BatchNodeLayer(GameContents contents)
        {
            // Builds the map afresh for each construction, so entries from an earlier level never
            // mix in, and Dictionary.Add cannot see a duplicate key from a previous call.
            Level level = LevelExtension.FromInt(GameData.SharedData.PlayingLevel);

            BatchSpriteNames = new Dictionary<string, string>();
            // Each case sets the sheet name and adds the level's images; the keys use the level
            // folder, and the values use the upper-case level prefix that the frames carry inside
            // the sheet.
            switch (level)
            {
                case Level.Forest:
                    {
                        SpriteSheet = "Forest";

                        BatchSpriteNames.Add("Forest/rollingrock1.png", "FOREST-rollingrock1.png");
                        BatchSpriteNames.Add("Forest/gianttree_break.png", "FOREST-gianttree_break.png");
                        BatchSpriteNames.Add("Forest/gianttree_leaves.png", "FOREST-gianttree_leaves.png");
                        BatchSpriteNames.Add("Forest/gianttree_trunk.png", "FOREST-gianttree_trunk.png");
                        BatchSpriteNames.Add("Forest/ground2.png", "FOREST-ground2.png");
                        BatchSpriteNames.Add("Forest/ground3.png", "FOREST-ground3.png");
                        BatchSpriteNames.Add("Forest/hitter1.png", "FOREST-hitter1.png");
                        BatchSpriteNames.Add("Forest/hitter2.png", "FOREST-hitter2.png");
                        BatchSpriteNames.Add("Forest/platform.png", "FOREST-platform.png");
                        BatchSpriteNames.Add("Forest/platform2.png", "FOREST-platform2.png");
                        BatchSpriteNames.Add("Forest/treebranch1_01.png", "FOREST-treebranch1_01.png");
                        BatchSpriteNames.Add("Forest/treebranch1_02.png", "FOREST-treebranch1_02.png");
                        BatchSpriteNames.Add("Forest/treebranch2_01.png", "FOREST-treebranch2_01.png");
                        BatchSpriteNames.Add("Forest/treebranch3_01.png", "FOREST-treebranch3_01.png");
                        break;
                    }
                case Level.Ice:
                    {
                        SpriteSheet = "Ice";

                        BatchSpriteNames.Add("Ice/hitter_long1.png", "ICE-hitter_long1.png");
                        BatchSpriteNames.Add("Ice/hitter_long2.png", "ICE-hitter_long2.png");
                        BatchSpriteNames.Add("Ice/hitter_short1.png", "ICE-hitter_short1.png");
                        BatchSpriteNames.Add("Ice/ice_fragment1.png", "ICE-ice_fragment1.png");
                        BatchSpriteNames.Add("Ice/ice_fragment2.png", "ICE-ice_fragment2.png");
                        BatchSpriteNames.Add("Ice/ice_fragment3.png", "ICE-ice_fragment3.png");
                        BatchSpriteNames.Add("Ice/ice_fragment4.png", "ICE-ice_fragment4.png");
                        BatchSpriteNames.Add("Ice/ice_fragment5.png", "ICE-ice_fragment5.png");
                        BatchSpriteNames.Add("Ice/ice_fragment6.png", "ICE-ice_fragment6.png");
                        BatchSpriteNames.Add("Ice/ice_fragment7.png", "ICE-ice_fragment7.png");
                        BatchSpriteNames.Add("Ice/icicle_wall1_bottom.png", "ICE-icicle_wall1_bottom.png");
                        BatchSpriteNames.Add("Ice/icicle_wall1_break_piece1.png", "ICE-icicle_wall1_break_piece1.png");
                        BatchSpriteNames.Add("Ice/icicle_wall1_break_piece2.png", "ICE-icicle_wall1_break_piece2.png");
                        BatchSpriteNames.Add("Ice/icicle_wall1_break_piece3.png", "ICE-icicle_wall1_break_piece3.png");
                        BatchSpriteNames.Add("Ice/icicle_wall1_break_piece4.png", "ICE-icicle_wall1_break_piece4.png");
                        BatchSpriteNames.Add("Ice/icicle_wall1_break_piece5.png", "ICE-icicle_wall1_break_piece5.png");
                        BatchSpriteNames.Add("Ice/icicle_wall1_break_piece6.png", "ICE-icicle_wall1_break_piece6.png");
                        BatchSpriteNames.Add("Ice/icicle_wall1_break_piece7.png", "ICE-icicle_wall1_break_piece7.png");
                        BatchSpriteNames.Add("Ice/icicle_wall1_top.png", "ICE-icicle_wall1_top.png");
                        BatchSpriteNames.Add("Ice/icicle_wall2_bottom.png", "ICE-icicle_wall2_bottom.png");
                        BatchSpriteNames.Add("Ice/icicle_wall2_top.png", "ICE-icicle_wall2_top.png");
                        BatchSpriteNames.Add("Ice/platform1.png", "ICE-platform1.png");
                        BatchSpriteNames.Add("Ice/platform2.png", "ICE-platform2.png");
                        break;
                    }
                case Level.Volcano:
                    {
                        SpriteSheet = "Volcano";

                        BatchSpriteNames.Add("Volcano/ground13.png", "VOLCANO-ground13.png");
                        BatchSpriteNames.Add("Volcano/ground3.png", "VOLCANO-ground3.png");
                        BatchSpriteNames.Add("Volcano/ground4.png", "VOLCANO-ground4.png");
                        BatchSpriteNames.Add("Volcano/ground5.png", "VOLCANO-ground5.png");
                        BatchSpriteNames.Add("Volcano/ground7.png", "VOLCANO-ground7.png");
                        BatchSpriteNames.Add("Volcano/hitter_long1.png", "VOLCANO-hitter_long1.png");
                        BatchSpriteNames.Add("Volcano/hitter_long2.png", "VOLCANO-hitter_long2.png");
                        BatchSpriteNames.Add("Volcano/hitter_short1.png", "VOLCANO-hitter_short1.png");
                        BatchSpriteNames.Add("Volcano/lava_wall1.png", "VOLCANO-lava_wall1.png");
                        BatchSpriteNames.Add("Volcano/lava_wall2.png", "VOLCANO-lava_wall2.png");
                        BatchSpriteNames.Add("Volcano/platform1.png", "VOLCANO-platform1.png");
                        BatchSpriteNames.Add("Volcano/platform2.png", "VOLCANO-platform2.png");
                        BatchSpriteNames.Add("Volcano/platform3.png", "VOLCANO-platform3.png");
                        BatchSpriteNames.Add("Volcano/secret_passage1.png", "VOLCANO-secret_passage1.png");
                        BatchSpriteNames.Add("Volcano/secret_passage2.png", "VOLCANO-secret_passage2.png");
                        break;
                    }
                case Level.Desert:
                    {
                        SpriteSheet = "Desert";

                        BatchSpriteNames.Add("Desert/cactus.png", "DESERT-cactus.png");
                        BatchSpriteNames.Add("Desert/hitter_long1.png", "DESERT-hitter_long1.png");
                        BatchSpriteNames.Add("Desert/hitter_long2.png", "DESERT-hitter_long2.png");
                        BatchSpriteNames.Add("Desert/hitter_short1.png", "DESERT-hitter_short1.png");
                        BatchSpriteNames.Add("Desert/pillar.png", "DESERT-pillar.png");
                        BatchSpriteNames.Add("Desert/platform1.png", "DESERT-platform1.png");
                        BatchSpriteNames.Add("Desert/platform2.png", "DESERT-platform2.png");
                        BatchSpriteNames.Add("Desert/platform3.png", "DESERT-platform3.png");
                        BatchSpriteNames.Add("Desert/rock1.png", "DESERT-rock1.png");
                        BatchSpriteNames.Add("Desert/rock2.png", "DESERT-rock2.png");
                        BatchSpriteNames.Add("Desert/rock3.png", "DESERT-rock3.png");
                        BatchSpriteNames.Add("Desert/rock4.png", "DESERT-rock4.png");
                        BatchSpriteNames.Add("Desert/rock5.png", "DESERT-rock5.png");
                        break;
                    }
                case Level.Machine:
                    {
                        SpriteSheet = "Machine";

                        BatchSpriteNames.Add("Machine/button_0001.png", "MACHINE-button_0001.png");
                        BatchSpriteNames.Add("Machine/button_0002.png", "MACHINE-button_0002.png");
                        BatchSpriteNames.Add("Machine/escalator3.png", "MACHINE-escalator3.png");
                        BatchSpriteNames.Add("Machine/escalator4.png", "MACHINE-escalator4.png");
                        BatchSpriteNames.Add("Machine/escalator5.png", "MACHINE-escalator5.png");
                        BatchSpriteNames.Add("Machine/escalator6.png", "MACHINE-escalator6.png");
                        BatchSpriteNames.Add("Machine/ground.png", "MACHINE-ground.png");
                        BatchSpriteNames.Add("Machine/hitter_long1.png", "MACHINE-hitter_long1.png");
                        BatchSpriteNames.Add("Machine/hitter_long2.png", "MACHINE-hitter_long2.png");
                        BatchSpriteNames.Add("Machine/hitter_short1.png", "MACHINE-hitter_short1.png");
                        BatchSpriteNames.Add("Machine/platform1.png", "MACHINE-platform1.png");
                        BatchSpriteNames.Add("Machine/platform2.png", "MACHINE-platform2.png");
                        BatchSpriteNames.Add("Machine/platform3.png", "MACHINE-platform3.png");
                        BatchSpriteNames.Add("Machine/stand.png", "MACHINE-stand.png");
                        BatchSpriteNames.Add("Machine/trail_short1.png", "MACHINE-trail_short1");
                        BatchSpriteNames.Add("Machine/wall1.png", "MACHINE-wall1");
                        BatchSpriteNames.Add("Machine/wall2.png", "MACHINE-wall2");
                        BatchSpriteNames.Add("Machine/wall3.png", "MACHINE-wall3");
                        BatchSpriteNames.Add("Machine/wall4.png", "MACHINE-wall4");
                        BatchSpriteNames.Add("Machine/wall5.png", "MACHINE-wall5");
                        BatchSpriteNames.Add("Machine/wrap_point.png", "MACHINE-wrap_point.png");
                        break;
                    }
            }
            // A level without a case leaves the map empty, so no texture is loaded and no batch
            // nodes are made; the static batch fields then keep whatever value they held before.
            if (BatchSpriteNames.Count > 0)
            {
                // Both batch nodes are built on the same texture path, so a sprite from this sheet
                // can go into either one; only their draw depth in contents differs.
                string texturePath = SpriteAnimationHelper.GetTexturePath(SpriteSheet, SpriteSheet);
                CacheManager.AddPlistTexture(SpriteSheet, SpriteSheet, RAMPriority.High, true, BodyType.Wall);

                BatchNodeBack = new CCSpriteBatchNode(texturePath);
                BatchNodeFront = new CCSpriteBatchNode(texturePath);

                // The back node sits at DepthBatchNodeFrameBack and the front node at
                // DepthBatchNodeFrameFront, which is the same threshold that AddNode uses to
                // choose between them.
                contents.AddChild(BatchNodeBack, Constants.DepthBatchNodeFrameBack);
                contents.AddChild(BatchNodeFront, Constants.DepthBatchNodeFrameFront);
            }
        }

        /// <summary>
        /// Static, so the static lookup methods can read the frame names without holding an
        /// instance; each constructor call replaces it.
        /// </summary>
        static Dictionary<string, string> BatchSpriteNames = new Dictionary<string, string>();
    }
}
