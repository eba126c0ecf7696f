/*
 * Static factories, grouped by the ice and volcano themes, build level objects from the custom
 * properties of the body at the given index in the level JSON, passing them to the object's
 * constructor along with the shared parameters. Each property read passes a fallback value, except
 * the vector reads of Power and Destination. The snow ball and invisible container need no extra
 * settings, so their factories take no file.
 */
using System;
using Box2D.Common;

namespace Alien.Objects
{
    /// <summary>
    /// Builds the level objects whose constructors take settings beyond the common parameters,
    /// reading them from the body's custom properties in the level file.
    /// </summary>
    public static class Rube
    {
        public static class Ice
        {
            public static BreakableIceWall CreateWall(GameObjectParameters param, int index, JSONFile json)
            {
                // Reads the same BreakableGroup property that CreatePiece reads. A body without it
                // gets Breakable.InvalidGroup, and the threshold falls back to 0.
                return new BreakableIceWall(param,
                    json.GetBodyCustomPropertyInt(index, "BreakableGroup", Breakable.InvalidGroup),
                    json.GetBodyCustomPropertyInt(index, "BreakThreshold", 0));
            }

            public static BreakableWallPiece CreatePiece(GameObjectParameters param, int index, JSONFile json)
            {
                return new BreakableWallPiece(param,
                    json.GetBodyCustomPropertyInt(index, "BreakableGroup", Breakable.InvalidGroup));
            }

            public static Icicle CreateIcicle(GameObjectParameters param, int index, JSONFile json)
            {
                // The arguments are mass, regen delay and fall delay, in that order, and each
                // falls back to the matching Icicle default constant.
                return new Icicle(param,
                    json.GetBodyCustomPropertyFloat(index, "Mass", Icicle.DefaultIcicleMass),
                    json.GetBodyCustomPropertyFloat(index, "RegenDelay", Icicle.DefaultIcicleRegenDelay),
                    json.GetBodyCustomPropertyFloat(index, "FallDelay", Icicle.DefaultIcicleFallDelay));
            }

            public static SnowBall CreateSnowBall(GameObjectParameters param)
            {
                return new SnowBall(param);
            }
        }

        public static class Volcano
        {
            public static Lava CreateLava(GameObjectParameters param, int index, JSONFile json)
            {
                // With neither property set, this builds one column with a column scale of 32f.
                return new Lava(param,
                    json.GetBodyCustomPropertyInt(index, "Columns", 1),
                    json.GetBodyCustomPropertyFloat(index, "ColumnScale", 32f));
            }

            public static VentTrigger CreateVentTrigger(GameObjectParameters param, int index, JSONFile json)
            {
                // Target is passed on as text, and is empty when unset. The rotation falls back to
                // 0.
                return new VentTrigger(param,
                    json.GetBodyCustomPropertyString(index, "Target", ""),
                    json.GetBodyCustomPropertyFloat(index, "SteamRotation", 0f));
            }

            public static VentPulse CreateVentPulse(GameObjectParameters param, int index, JSONFile json)
            {
                // Enum.Parse is case-sensitive and throws ArgumentException for text that names no
                // Direction member, so the level file must spell it exactly. An unset property
                // parses "None".
                var direction = (VentPulse.Direction) Enum.Parse(typeof(VentPulse.Direction),
                    json.GetBodyCustomPropertyString(index, "Direction", "None"));
                // Power has no fallback in this call. Its x and y are copied into a new
                // VentPulse.Power.
                b2Vec2 vector = json.GetBodyCustomPropertyVec2(index, "Power");
                var power = new VentPulse.Power { X = vector.x, Y = vector.y };
                return new VentPulse(param, direction, power,
                    json.GetBodyCustomPropertyFloat(index, "SteamRotation", 0f));
            }

            public static Passage CreatePassage(GameObjectParameters param, int index, JSONFile json)
            {
                // Destination is handed over as the b2Vec2 itself, unlike Power, which is
                // converted.
                return new Passage(param, json.GetBodyCustomPropertyVec2(index, "Destination"));
            }

            public static InvisibleContainer CreateInvisibleContainer(GameObjectParameters param)
            {
                return new InvisibleContainer(param);
            }
        }
    }
}
