// Stand-in for MonoGame's small value types and enums: Vector2, Color, MathHelper, GameRunBehavior, DisplayOrientation, PlayerIndex.
using System;

namespace Microsoft.Xna.Framework
{
    public struct Vector2
    {
        public float X;
        public float Y;

        public Vector2(float x, float y)
        {
            X = x;
            Y = y;
        }
    }

    public struct Color
    {
        public byte R;
        public byte G;
        public byte B;
        public byte A;

        public Color(int r, int g, int b)
            : this(r, g, b, 255)
        {
        }

        public Color(int r, int g, int b, int a)
        {
            R = (byte)Math.Clamp(r, 0, 255);
            G = (byte)Math.Clamp(g, 0, 255);
            B = (byte)Math.Clamp(b, 0, 255);
            A = (byte)Math.Clamp(a, 0, 255);
        }

        public static Color Black { get { return new Color(0, 0, 0); } }
        public static Color LightGray { get { return new Color(211, 211, 211); } }
        public static Color WhiteSmoke { get { return new Color(245, 245, 245); } }
    }

    public static class MathHelper
    {
        public static float Clamp(float value, float min, float max)
        {
            // With min above max, this stub returns max for any value not below min. MonoGame
            // applies max first and then min, so it returns min there.
            return value < min ? min : value > max ? max : value;
        }
    }

    public enum GameRunBehavior
    {
        Asynchronous,
        Synchronous
    }

    [Flags]
    public enum DisplayOrientation
    {
        Default = 0,
        LandscapeLeft = 1,
        LandscapeRight = 2,
        Portrait = 4
    }

    public enum PlayerIndex
    {
        One,
        Two,
        Three,
        Four
    }
}
