/*
 * Builds a playable GameLayer from a level JSON file. LoadLevel swaps sounds and textures when the
 * level changes, then the file for the level and stage is parsed into the shared JSONFile.
 * CreateGameLayer makes a Box2D world and turns each JSON body into a game object by its type
 * string. It then sorts the game object images by body size and attaches them, and builds the
 * Stage subclass for the level. Static scratch properties carry per-body state from CreateParam to
 * NewParam and to the body switch, and Cleanup resets them at the end, so loads must run one at a
 * time.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Alien.Objects;
using Box2D.Common;
using Box2D.Dynamics;
using Cocos2D;
using Microsoft.Xna.Framework.Audio;

namespace Alien
{
    public static class LevelLoader
    {
        /// <summary>
        /// Root folder for level files, both in the content pipeline and under Downloads; with
        /// GetLevelName the relative path is Levels, then the level's asset folder, then
        /// Level&lt;level&gt;-&lt;stage&gt;.json.
        /// </summary>
        private const string LevelFolder = "Levels";

        /// <summary>
        /// Compared with an ActionTrigger body's script using ordinal, case-sensitive string
        /// equality; a script that matches neither constant adds no object.
        /// </summary>
        public const string ActionScriptSwipeScreen = "SwipeScreen";
        public const string ActionScriptMakeObjectDynamic = "MakeObjectDynamic";
        

		/// <summary>
		/// Maps a JSON body's type string to BodyType. Any string not listed, including a different
		/// casing, becomes None in NewBodyType, and CreateGameContent then adds nothing for that
		/// body.
		/// </summary>
		private static readonly Dictionary<string, BodyType> BodyTypes = new Dictionary<string, BodyType>
        {
            {"None", BodyType.None},
            {"Wall", BodyType.Wall},
            {"Character", BodyType.Character},
            {"Border", BodyType.Border},
            {"Hitter", BodyType.Hitter},
            {"Mover", BodyType.Mover},
            {"Rock", BodyType.Rock},
			{"Crystal", BodyType.Crystal},
            {"Fragment", BodyType.Fragment},
            {"ZoomZone", BodyType.ZoomZone},
            {"ActionTrigger", BodyType.ActionTrigger},
            {"BreakableIceWall", BodyType.BreakableIceWall},
            {"BreakableWallPiece", BodyType.BreakableWallPiece},
            {"Icicle", BodyType.Icicle},
            {"IcicleRoof", BodyType.IcicleRoof},
            {"SnowBall", BodyType.SnowBall},
            {"VolcanoLava", BodyType.VolcanoLava},
            {"VolcanoVentTrigger", BodyType.VolcanoVentTrigger},
            {"VolcanoVentPulse", BodyType.VolcanoVentPulse},
            {"VolcanoPassage", BodyType.VolcanoPassage},
            {"InvisibleContainer", BodyType.InvisibleContainer},
            {"Twister", BodyType.Twister},
            {"StickyWall", BodyType.StickyWall},
            {"NullObject", BodyType.NullObject},
            {"SensorMover", BodyType.SensorMover},
            {"Escalator", BodyType.Escalator},
            {"SensorMoverStop", BodyType.SensorMoverStop},
            {"Gear", BodyType.Gear},
            {"Quicksand", BodyType.Quicksand},
        };

		/// <summary>
		/// Keys are lower case apart from None, so a type string such as "Sky" is not found and the
		/// image is treated as None and ignored.
		/// </summary>
		private static readonly Dictionary<string, ImageType> ImageTypes = new Dictionary<string, ImageType>
		{
		    {"None", ImageType.None},
		    {"hills", ImageType.Hills},
            {"sky", ImageType.Sky},
            {"gameobject", ImageType.GameObject}
		};

        /// <summary>
        /// Level number to asset folder. GetLevelName indexes this directly, so a level outside 1
        /// to 5 throws KeyNotFoundException before any parsing.
        /// </summary>
        private static readonly Dictionary<int, string> LevelAssetFolders = new Dictionary<int, string>
        {
            {1, AssetFolder.Forest},
            {2, AssetFolder.Ice},
            {3, AssetFolder.Volcano},
            {4, AssetFolder.Desert},
            {5, AssetFolder.Machine}
        };

        /// <summary>
        /// One parser shared by every load; all Json reads below refer to whatever ParseJSON last
        /// loaded into it.
        /// </summary>
        private static JSONFile Json = new JSONFile();
        /// <summary>
        /// Scratch state for the body being read: CreateParam sets FixtureCount, Position and
        /// TypeBody, then NewParam and the switch in CreateGameContent read them. TypeImage is set
        /// the same way for each image.
        /// </summary>
        private static int FixtureCount { get; set; }
        private static b2Vec2 Position { get; set; }
        private static BodyType TypeBody { get; set; }
        private static ImageType TypeImage { get; set; }


       /// <summary>
       /// Example: level 2, stage 3 gives the Ice asset folder combined with "Level2-3.json".
       /// </summary>
       private static string GetLevelName(int level, int stage)
        {
            string levelAsset = LevelAssetFolders[level];
            return Path.Combine(levelAsset, "Level" + level + "-" + stage + ".json");
        }

        /// <summary>
        /// Loads the text through the Cocos2D content loader, relative to the content root, so the
        /// file must be packaged with the game.
        /// </summary>
        private static string OpenLevelFile(int level, int stage)
        {
            string levelName = GetLevelName(level, stage);
            string path = Path.Combine(LevelFolder, levelName);
            return CCContent.LoadContentFile(path);
        }

        /// <summary>
        /// Reads the same relative path from the device's public Downloads folder through Android
        /// and Java file APIs, returning null when the file does not exist; LoadLevel does not use
        /// it.
        /// </summary>
        public static string GetRubeJsonFromDataDirectory(int level, int stage)
        {
            var downloads = Android.OS.Environment.GetExternalStoragePublicDirectory(Android.OS.Environment.DirectoryDownloads);
            string path = Path.Combine(Path.Combine(downloads.AbsolutePath, LevelFolder), GetLevelName(level, stage));
            var file = new Java.IO.File(path);

            if (!file.Exists())
                return null;

            using (var reader = new StreamReader(file.AbsolutePath))
            {
                return reader.ReadToEnd();
            }
        }

        public static GameLayer LoadLevel(int level, int stage, Character character)
        {
            // Sounds and texture caches are swapped only when the level number changes, so
            // replaying a level or moving to another stage of it keeps them loaded. The unload
            // call reads the previous PlayingLevel, so this block must run before PlayingLevel is
            // overwritten below.
            if (GameData.SharedData.PlayingLevel != level)
            {
                GameSounds.SharedGameSounds.PreloadUniversalSounds();
                // unload all other level sounds
                GameSounds.SharedGameSounds.UnloadSounds(GameData.SharedData.PlayingLevel);
                //preload this level only
                GameSounds.SharedGameSounds.PreloadSounds(level);                
                //unload all other textures
                CacheManager.ClearForNextLevel();                
            }

            //pull back the priority of all textures by 1
            //external levels load textures with priority 0
            CacheManager.DecreaseTexturePriority();

            // Stored before building, so the next LoadLevel compares against this level even if
            // creating the game layer throws.
            GameData.SharedData.PlayingLevel = level;
            GameData.SharedData.PlayingStage = stage;
            return CreateGame(level, stage, character);
        }

        private static GameLayer CreateGame(int level, int stage, Character character)
        {
            // Parsing must come first, because CreateGameLayer and every helper it calls read only
            // from Json. The load counter rises only once parsing has returned.
            LoadJson(level, stage);
            GameData.SharedData.NumberGameLoaded++;
            return CreateGameLayer(level, character);
        }

        private static void LoadJson(int level, int stage)
        {
            Json.ParseJSON(OpenLevelFile(level, stage));
        }

        private static GameLayer CreateGameLayer(int level, Character character)
        {
            // An undefined level number becomes Level.None, which CreateStage turns into a null
            // stage.
            var l = LevelExtension.FromInt(level);
            var world = CreateWorld();
            // Bodies are created before images, because each ImageHolder looks its sprite object
            // up by body index in gameContent.
            var gameContent = CreateGameContent(l, world, character);
            var gameLayer = new GameLayer(world);

            // Initalize sprites
            //first create the draw orders
            var drawOrders = new List<ImageHolder>();

            // World custom properties, with defaults when absent: overall background scale 1 and
            // no alternate flipping for hills or sky.
            var backgroundOverallScale = Json.GetWorldCustomPropertyInt("BackGrounds", 1);
            bool hillsFlipAlternate = Json.GetWorldCustomPropertyBool("HillsFlipAlternate", false);
            bool skyFlipAlternate = Json.GetWorldCustomPropertyBool("SkyFlipAlternate", false);



            for (int i = 0; i < Json.GetImageSize(); i++)
            {
                var spriteName = Json.GetImageName(i);
                CCLog.Log("image name: " + spriteName);
                // The image type passes through the static TypeImage, which the switch reads in
                // the same iteration.
                TypeImage = NewImageType(Json.GetImageType(i));
                CCLog.Log("ImageType: " + Json.GetImageType(i));
                switch (TypeImage)
                {
                    case ImageType.None:
                        break;
                    case ImageType.Sky:
                        {
                            Logger.Print("LevelLoader", "Adding sky \"" + spriteName + "\"");
                            gameLayer.BGLayer.AddSky(spriteName, Json.GetImageScale(i), backgroundOverallScale, skyFlipAlternate);
								
                        }

                        break;
                    case ImageType.Hills:
                        {
                            Logger.Print("LevelLoader", "Adding hills \"" + spriteName + "\"");
                            gameLayer.BGLayer.AddHills(spriteName, Json.GetImageScale(i), backgroundOverallScale, hillsFlipAlternate);
                        }
                        break;
                    case ImageType.GameObject:
                        // The image center is converted from physics units to points with
                        // PtmRatio. renderOrder is read as a float and truncated, so 2.7 gives z
                        // order 2, and opacity defaults to 1.
                        drawOrders.Add(new ImageHolder(gameContent,
                                                       Json.GetImageInt(i, "body"),
                                                       spriteName,
                                                       Json.GetImageScale(i),
                                                       new CCPoint(Json.GetImageCenter(i, "x") * Constants.PtmRatio,
                                                                   Json.GetImageCenter(i, "y") * Constants.PtmRatio),
                                                       Json.GetImageFloat(i, "opacity", 1f),
                                                       (int)Json.GetImageFloat(i, "renderOrder",0),
                                                       Json.GetImageAngle(i),
                                                       Json.GetImageBool(i, "flip")));
                        break;
                    default:
                        break;
                }
            }

            // Images whose bodies report larger sizes are added first, and images without a body
            // share key 0. OrderByDescending is a stable sort, so images with equal keys keep
            // their JSON order.
            var images = drawOrders.OrderByDescending(o => o.SortBy).ToList();

            foreach (ImageHolder image in images)
            {
                image.AddImage(gameContent);
            }

            //when all the images are created, add the actual objects
            //and create the targets as well.
            gameContent.AddGameObjectsToLevel();

            // A missing FirstTarget property looks up the empty name. If no object matches, null
            // passes through the IZoomTarget cast below; a match that does not implement
            // IZoomTarget throws InvalidCastException there.
            var firstTarget = gameContent.GetGameObjectByName(Json.GetWorldCustomPropertyString("FirstTarget", ""));




            // Declaration and creation stage stast          
            var stats = new StageStats(Json.GetWorldCustomPropertyInt("LevelTime", 60),
                                        gameContent.CrystalCount,
                                        Json.GetWorldCustomPropertyInt("PointsForSilver", 0),
                                        Json.GetWorldCustomPropertyInt("PointsForGold", 0),
                                        Json.GetWorldCustomPropertyInt("PointsPerSecond", 1),
                                        Json.GetWorldCustomPropertyInt("PointsPerCrystal", 1));
            // The stats above fall back to 60 seconds, 0 points for silver and gold, and 1 point
            // per second and per crystal. The crystal count comes from the objects created
            // earlier.
            var stage = CreateStage(l, gameContent, stats);
            gameLayer.OnCreatedBox2DBodies(stage, (IZoomTarget) firstTarget);
            // Resets only the scratch properties; Json keeps the parsed level until the next load
            // replaces it.
            Cleanup();
            return gameLayer;
        }

        /// <summary>
        /// Reads one fixture's vertices under the given shape key, such as "polygon" or "chain", in
        /// file order; a count of zero gives an empty array.
        /// </summary>
        private static b2Vec2[] GetVertices(int index, int fixtureIndex, string shape)
        {
            var size = Json.GetFixtureShapeVerticesCount(index, fixtureIndex, shape);
            b2Vec2[] vertices = new b2Vec2[size];

            for (int i = 0; i < size; i++)
            {
                vertices[i] = new b2Vec2(
                    Json.GetFixtureShapeVerticeX(index, fixtureIndex, shape, i),
                    Json.GetFixtureShapeVerticeY(index, fixtureIndex, shape, i));
            }

            return vertices;
        }

        /// <summary>
        /// Returns one vertex array per fixture, so list index i belongs to fixture i of the body.
        /// </summary>
        private static List<b2Vec2[]> GetFixtureVertices(int index, int fixtureCount, string shape)
        {
            var verticesList = new List<b2Vec2[]>();

            for (int i = 0; i < fixtureCount; i++)
            {
                verticesList.Add(GetVertices(index, i, shape));
            }

            return verticesList;
        }

        /// <summary>
        /// Like the friction and sensor arrays, this is parallel to the fixtures: entry i is
        /// fixture i's density, or 0 when the JSON omits it.
        /// </summary>
        private static float[] GetDensities(int index, int fixtureCount)
        {
            var densities = new float[fixtureCount];
            for (int i = 0; i < fixtureCount; i++)
            {
                densities[i] = Json.GetBodyFixtureFloat(index, i, "density", 0f);
            }
            return densities;
        }

        /// <summary>
        /// A missing friction value reads as 0.
        /// </summary>
        private static float[] GetFrictions(int index, int fixtureCount)
        {
            var frictions = new float[fixtureCount];
            for (int i = 0; i < fixtureCount; i++)
            {
                frictions[i] = Json.GetBodyFixtureFloat(index, i, "friction", 0f);
            }
            return frictions;
        }

        /// <summary>
        /// A missing sensor flag reads as false, so the fixture collides.
        /// </summary>
        private static bool[] GetIsSensors(int index, int fixturecount)
        {
            var isSensors = new bool[fixturecount];
            for (int i = 0; i < fixturecount; i++)
            {
                isSensors[i] = Json.GetBodyFixtureBool(index, i, "sensor", false);
            }
            return isSensors;
        }

        /// <summary>
        /// Picks the Stage subclass for the level; None, or any level not listed, returns null.
        /// </summary>
        private static Stage CreateStage(Level level, GameContents content, StageStats stats)
        {
            switch (level)
            {
                case Level.Forest:
                    return new ForestStage(content, stats);
                case Level.Ice:
                    return new IceStage(content, stats);
                case Level.Volcano:
                    return new VolcanoStage(content, stats);
                case Level.Desert:
                    return new DesertStage(content, stats);
                case Level.Machine:
                    return new MachineStage(content, stats);
                default:
                    return null;
            }
        }

        private static b2World CreateWorld()
        {
            var gravity = new b2Vec2(Json.GetWorldGravity("x"), Json.GetWorldGravity("y"));
            var world = new b2World(gravity);

            // With sleeping disabled, Box2D keeps simulating resting bodies instead of putting
            // them to sleep.
            world.AllowSleep = false;
            world.SetContinuousPhysics(true); //this will make the player not go through things very quickly.
            return world;

        }

        private static GameContents CreateGameContent(Level level, b2World world, Character character)
        {
            var gc = new GameContents();

            // Walks every JSON body in order. CreateParam sets TypeBody as a side effect and the
            // switch reads it afterwards, so those two steps must stay in this order.
            for (var i = 0; i < Json.GetSize(); i++)
            {
                Logger.Print("LevelLoader", "Loading \"" + Json.GetBodyName(i) + "\"");
                var param = CreateParam(world, i);
                switch (TypeBody)
                {
                    // None covers unknown type strings too; their parameters were still built, but
                    // no object is added.
                    case BodyType.None:
                        break;
                    case BodyType.NullObject:
                        gc.AddGameObject(new NullObject(param));
                        break;
                    case BodyType.Wall:
                        gc.AddGameObject(new Wall(param));
                        break;
                    case BodyType.IcicleRoof:
                        gc.AddGameObject(new IcicleRoof(param));
                        break;
                    case BodyType.Character:
                        // The caller's Character instance is built from this body and stored,
                        // instead of a new object being created.
                        character.CreateCharacter(param);
                        gc.Character = character;
                        break;
                    case BodyType.Border:
                        var name = param.Name;
                        var border = new Border(param);

                        // Borders are kept only under these exact names; a Border body with any
                        // other name is constructed but assigned nowhere in gc.
                        if (name.Equals("border_top"))
                            gc.BorderTop = border;
                        else if (name.Equals("border_bottom"))
                            gc.BorderBottom = border;
                        else if (name.Equals("border_left"))
                            gc.BorderLeft = border;
                        else if (name.Equals("border_right"))
                            gc.BorderRight = border;
                        break;
                    case BodyType.Hitter:
                        var hitter = new Hitter(param);
                        gc.AddInteractable(hitter, hitter);
                        break;
                    case BodyType.Mover:
                        gc.AddGameObject(new Mover(param));
                        break;
                    case BodyType.SensorMover:
                        gc.AddGameObject(new SensorMover(param));
                        break;
                    case BodyType.Escalator:
                        gc.AddGameObject(new Escalator(param));
                        break;
                    case BodyType.SensorMoverStop:
                        gc.AddGameObject(new SensorMoverStop(param));
                        break;
                    case BodyType.Rock:
                        gc.AddGameObject(new Rock(param));
                        break;
                    case BodyType.Crystal:
                        gc.AddGameObject(new Crystal(param));
                        break;
                    case BodyType.Fragment:
                        gc.AddGameObject(new Fragment(param));
                        break;
                    case BodyType.ActionTrigger:
						var actionScriptStr = Json.GetBodyScript(i);
                        
                        // Each script string builds its trigger; any other script string
                        // adds nothing.
                        if (actionScriptStr.Equals(ActionScriptSwipeScreen))
						{
                            gc.AddGameObject(new ActionTriggerSwipe(param));
                        }
                        if (actionScriptStr.Equals(ActionScriptMakeObjectDynamic))
                        {
                            gc.AddGameObject(new ActionTriggerMakeObjectDynamic(param));
                        }

                        break;
                    case BodyType.ZoomZone:
                        gc.AddGameObject(new ZoomZone(param));
                        break;
                    case BodyType.BreakableIceWall:
                        gc.AddGameObject(Rube.Ice.CreateWall(param, i, Json));
                        break;
                    case BodyType.BreakableWallPiece:
                        gc.AddGameObject(Rube.Ice.CreatePiece(param, i, Json));
                        break;
                    case BodyType.Icicle:
                        gc.AddBreakableIcicle(Rube.Ice.CreateIcicle(param, i, Json));
                        break;
                    case BodyType.SnowBall:
                        gc.AddGameObject(Rube.Ice.CreateSnowBall(param));
                        break;
                    case BodyType.VolcanoLava:
                        gc.AddGameObject(Rube.Volcano.CreateLava(param, i, Json));
                        break;
                    case BodyType.VolcanoVentTrigger:
                        gc.AddGameObject(Rube.Volcano.CreateVentTrigger(param, i, Json));
                        break;
                    case BodyType.VolcanoVentPulse:
                        gc.AddGameObject(Rube.Volcano.CreateVentPulse(param, i, Json));
                        break;
                    case BodyType.VolcanoPassage:
                        gc.AddGameObject(Rube.Volcano.CreatePassage(param, i, Json));
                        break;
                    case BodyType.InvisibleContainer:
                        gc.AddGameObject(Rube.Volcano.CreateInvisibleContainer(param));
                        break;
                    case BodyType.Twister:
                        gc.AddGameObject(new Twister(param));
                        break;
                    case BodyType.StickyWall:
                        gc.AddGameObject(new StickyWall(param));
                        break;
                    case BodyType.Gear:
                        gc.AddGameObject(new Gear(param));
                        break;
                    case BodyType.Quicksand:
                        gc.AddGameObject(new Quicksand(param));
                        break;
                }
            }

            // Linking runs only after every body exists, since each pair it matches needs both
            // objects already created.
            InitGameContent(level, gc);
            return gc;
        }

        private static void InitGameContent(Level level, GameContents content)
        {
            Logger.Print("LevelLoader", "Init game content.");
            // Only Ice and Volcano levels need a linking pass; all other levels pass through
            // unchanged.
            switch (level)
            {
                case Level.Forest:
                    break;
                case Level.Ice:
                    MatchWallPieces(content);
                    break;
                case Level.Volcano:
                    MatchVentTriggersToTarget(content);
                    break;
            }
        }

        private static GameObjectParameters CreateParam(b2World world, int bodyIndex)
        {
            // These three scratch values must be set before NewParam runs, which reads all of
            // them.
            FixtureCount = Json.GetFixtureCount(bodyIndex);
            Position = new b2Vec2(Json.GetBodyFloat(bodyIndex, "position", "x"),
                                  Json.GetBodyFloat(bodyIndex, "position", "y"));

            TypeBody = NewBodyType(Json.GetBodyType(bodyIndex));
            return NewParam(world, bodyIndex);
        }

        private static BodyType NewBodyType(string typeStr)
        {
            BodyType type;

            // Unknown type strings map to None instead of throwing.
            if (!BodyTypes.TryGetValue(typeStr, out type))
                return BodyType.None;

            return type;
        }

        private static ImageType NewImageType(string typeStr)
        {
            ImageType type;

            if (!ImageTypes.TryGetValue(typeStr, out type))
                return ImageType.None;

            return type;
        }

        private static GameObjectParameters NewParam(b2World world, int bodyIndex)
        {
            var p = new GameObjectParameters();
            // Location comes from the scratch Position set in CreateParam. Power values default to
            // 0 and MoveDuration to 1 when the JSON lacks them.
            p.Location = Position;
            p.World = world;
            p.FixtureCount = FixtureCount;
            p.RubeIndex = bodyIndex;
            p.Name = Json.GetBodyName(bodyIndex);
            p.Child = Json.GetChildBody(bodyIndex);
            p.Sound = Json.GetBodySound(bodyIndex);
            p.GravityScale = Json.GetBodyGravityScale(bodyIndex);
            p.Angle = Json.GetBodyFloat(bodyIndex, "angle");
            p.Densities = GetDensities(bodyIndex, FixtureCount);
            p.Frictions = GetFrictions(bodyIndex, FixtureCount);
            p.IsSensors = GetIsSensors(bodyIndex, FixtureCount);
            p.PowerX = Json.GetBodyPowerX(bodyIndex, 0);
            p.PowerY = Json.GetBodyPowerY(bodyIndex, 0);
            p.MoveDuration = Json.GetBodyDuration(bodyIndex, 1f);
            switch (TypeBody)
            {
                case BodyType.None:
                case BodyType.Character:
                    // Character bodies have their JSON name replaced with "Character" and get no
                    // vertices.
                    p.Name = "Character";
                    break;
                case BodyType.Border:
                    // Border fixtures are read as "chain" shapes; every other type reads "polygon"
                    // vertices.
                    p.Vertices = GetFixtureVertices(bodyIndex, FixtureCount, "chain");
                    break;
                default:
                    p.Vertices = GetFixtureVertices(bodyIndex, FixtureCount, "polygon");
                    break;
            }
            return p;
        }

        private static void MatchWallPieces(GameContents content)
        {
            var breakableWalls = content.GetGameObjectsByType(BodyType.BreakableIceWall);
            var breakableWallPieces = content.GetGameObjectsByType(BodyType.BreakableWallPiece);

            // Checks every wall against every piece and attaches each piece whose BreakableGroup
            // equals the wall's. A piece that matches two walls is added to both.
            foreach (IGameObject breakableWall in breakableWalls)
            {
                foreach (IGameObject breakableWallPiece in breakableWallPieces)
                {
                    var wall = (BreakableWall) breakableWall;
                    var piece = (BreakableWallPiece) breakableWallPiece;

                    if (wall.BreakableGroup == piece.BreakableGroup)
                        wall.AddChildPiece(piece);
                }
            }
        }

        private static void MatchVentTriggersToTarget(GameContents content)
        {
            var ventTriggers = content.GetGameObjectsByType(BodyType.VolcanoVentTrigger);
            foreach (IGameObject ventTrigger in ventTriggers)
            {
                var trigger = (VentTrigger) ventTrigger;
                // Targets are resolved by name only after all objects exist. When no object has
                // that name, Target is left unchanged.
                var target = (SpriteObject) content.GetGameObjectByName(trigger.TargetName);

                if (target != null)
                    trigger.Target = target;
            }
        }

        private static void Cleanup()
        {
            // Returns the scratch properties to their neutral values so nothing from this load
            // carries into the next one.
            FixtureCount = 0;
            Position = b2Vec2.Zero;
            TypeBody = BodyType.None;
            TypeImage = ImageType.None;

        }
    }
}
