/*
 * Defines a base for animated static sensor objects that start their animation when the stage
 * starts, and the Twister built on that base. On contact, the twister divides the touching body's
 * horizontal velocity by PowerX/10 and gives it an upward impulse. Its sound plays at most once
 * every three seconds.
 */
using System;
using Cocos2D;
using Box2D.Dynamics;
using Box2D.Collision.Shapes;
using Box2D.Common;
using Microsoft.Xna.Framework.Graphics;

namespace Alien
{
    public abstract class AnimatedSensorObject : AnimatedGameObject
    {
        public AnimatedSensorObject(BodyType type, GameObjectParameters param, String graphicsfolder, float animInterval, int maxFrames)
            : base(BodyType.Twister, param, graphicsfolder, animInterval, maxFrames, true)
        {
        }

        public override void OnStageStart()
        {
            StartAnimation();
        }

        public override bool IsSensor(bool issensor)
        {
            return true;
        }

        public override b2BodyType Getb2BodyType()
        {
            return b2BodyType.b2_staticBody;
        }
    }

    public class Twister : AnimatedSensorObject
    {
        private const String Folder = AssetFolder.Desert;
        private const Int32 MaxFrames = 4;
        private const Single AnimationInterval = .05f;//Seconds
        private Single PowerXDivNumber = 1;

        public Twister(GameObjectParameters param)
            : base(BodyType.Twister, param, Folder, AnimationInterval, MaxFrames)
        {
            // For example, PowerX 20 gives a divisor of 2, which halves horizontal speed. PowerX
            // 10 leaves the speed unchanged, and values between 0 and 10 speed the body up.
            PowerXDivNumber = param.PowerX / 10f;
        }

        public override SurfaceFormat GetPixelFormat()
        {
            // Returns the 32-bit format instead of the 16-bit default set in CacheManager.
            return SurfaceFormat.Bgra32;
        }

        public bool CanPlayTwisterSound = true;

        public void SetCanPlayTwisterSoundTrue(float delta)
        {
            CanPlayTwisterSound = true;
        }

        public override void OnImpactStart(ContactListener listen, GameBody pObject, b2Fixture pFixtureExternal, b2Fixture pFixtureInteral)
        {
            pObject.LinearVelocity = new b2Vec2(pObject.LinearVelocity.x / PowerXDivNumber, pObject.LinearVelocity.y);
            // Upward impulse from the twister body's PowerY, applied at the body's centre.
            pObject.ApplyLinearImpulse(new b2Vec2(0, this.GetBody().PowerY), pObject.WorldCenter);

            if (CanPlayTwisterSound)
            {
                GameSounds.SharedGameSounds.PlayTwister();
                // Cleared before the reset is scheduled, so overlapping contacts within the next 3
                // seconds stay silent.
                CanPlayTwisterSound = false;

                ScheduleOnce(SetCanPlayTwisterSoundTrue, 3f);
            }
        }
    }
}
