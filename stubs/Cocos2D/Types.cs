// Stand-in for Cocos2D-XNA's value types and small helpers (points, sizes, rects, colours, enums, log, random, content).
using System;
using System.IO;

namespace Cocos2D
{
    public struct CCPoint
    {
        public float X;
        public float Y;

        public CCPoint(float x, float y)
        {
            X = x;
            Y = y;
        }

        public static readonly CCPoint Zero = new CCPoint(0, 0);

        public static CCPoint operator *(CCPoint p, float f)
        {
            return new CCPoint(p.X * f, p.Y * f);
        }

        public static CCPoint operator -(CCPoint a, CCPoint b)
        {
            return new CCPoint(a.X - b.X, a.Y - b.Y);
        }

        public override string ToString()
        {
            return "(" + X + ", " + Y + ")";
        }
    }

    public struct CCSize
    {
        public float Width;
        public float Height;

        public CCSize(float width, float height)
        {
            Width = width;
            Height = height;
        }

        public static readonly CCSize Zero = new CCSize(0, 0);

        public CCPoint Center
        {
            get { return new CCPoint(Width / 2, Height / 2); }
        }

        public override string ToString()
        {
            return Width + "x" + Height;
        }
    }

    public struct CCRect
    {
        public CCPoint Origin;
        public CCSize Size;

        public CCRect(float x, float y, float width, float height)
        {
            Origin = new CCPoint(x, y);
            Size = new CCSize(width, height);
        }

        public CCPoint LowerLeft
        {
            get { return Origin; }
        }

        public CCPoint UpperRight
        {
            get { return new CCPoint(Origin.X + Size.Width, Origin.Y + Size.Height); }
        }

        internal bool Contains(CCPoint p)
        {
            return p.X >= Origin.X && p.X <= Origin.X + Size.Width && p.Y >= Origin.Y && p.Y <= Origin.Y + Size.Height;
        }
    }

    public struct CCColor3B
    {
        internal byte R, G, B;

        public CCColor3B(Microsoft.Xna.Framework.Color color)
        {
            R = color.R;
            G = color.G;
            B = color.B;
        }

        internal CCColor3B(byte r, byte g, byte b)
        {
            R = r;
            G = g;
            B = b;
        }
    }

    public struct CCColor4F
    {
        public float R;
        public float G;
        public float B;
        public float A;

        public CCColor4F(float r, float g, float b, float a)
        {
            R = r;
            G = g;
            B = b;
            A = a;
        }
    }

    public static class CCTypes
    {
        public static CCColor3B CCBlack
        {
            get { return new CCColor3B(0, 0, 0); }
        }
    }

    public enum CCResolutionPolicy
    {
        /// <summary>
        /// Only FixedHeight here; Cocos2D-XNA's policy enum has other members, such as ShowAll.
        /// </summary>
        FixedHeight
    }

    public enum CCDirectorProjection
    {
        /// <summary>
        /// Only Projection2D here; Cocos2D-XNA also has Projection3D.
        /// </summary>
        Projection2D
    }

    public enum CCEmitterMode
    {
        /// <summary>
        /// Only Gravity here; Cocos2D-XNA also has a Radius mode.
        /// </summary>
        Gravity
    }

    public static class CCMacros
    {
        public static float CCRadiansToDegrees(float angle)
        {
            return angle * (180f / (float)Math.PI);
        }
    }

    public static class CCRandom
    {
        private static readonly Random random = new Random();

        /// <summary>A number from min up to, not including, max.</summary>
        public static int Next(int min, int max)
        {
            return random.Next(min, max);
        }

        public static float GetRandomFloat(float min, float max)
        {
            return min + (float)random.NextDouble() * (max - min);
        }

        /// <summary>A number from min up to and including max.</summary>
        public static int GetRandomInt(int min, int max)
        {
            return random.Next(min, max + 1);
        }
    }

    public static class CCLog
    {
        public static void Log(string message)
        {
            Console.Error.WriteLine(message);
        }
    }

    public class CCContent
    {
        /// <summary>The text of Content/<paramref name="file"/> beside the program.</summary>
        public static string LoadContentFile(string file)
        {
            return File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Content", file));
        }
    }

    /// <summary>Kept only because the game makes one; nothing reads it.</summary>
    public class CCTimer
    {
    }

    public class CCPointConverter
    {
    }

    public class CCRectConverter
    {
    }

    public class CCSizeConverter
    {
    }
}
