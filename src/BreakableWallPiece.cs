/*
 * Fragment of a breakable wall that stays static until its wall makes it dynamic. After that it
 * checks once a second and removes its own sprite and body as soon as the body stops moving. On
 * its first contact it plays one impact sound, chosen by the current level.
 */
using Box2D.Common;
using Box2D.Dynamics;
using Cocos2D;
using Microsoft.Xna.Framework;
using System;


namespace Alien
{
    public class BreakableWallPiece
        : Wall
        , IComparable<BreakableWallPiece>
    {
        public int BreakableGroup { get; private set; }
        private bool SoundPlayed;

        public BreakableWallPiece(GameObjectParameters param, int breakableGroup)
            : base(BodyType.BreakableWallPiece, param)
        {
            this.BreakableGroup = breakableGroup;
        }

        public void ScheduleRemoval()
        {
            // This schedule repeats every second until RemoveIfNotMoving finds the body at rest.
            this.Schedule(RemoveIfNotMoving, 1);
        }

        private void RemoveIfNotMoving(float dt)
        {
            if (!GetBody().IsInMotion)
            {
                // Unscheduling first stops further polls from running on a removed object.
                this.Unschedule(RemoveIfNotMoving);
                CleanAll();
            }
        }

        public override void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            if (!SoundPlayed)
            {
                // The flag is set before the level switch, so the first contact uses up the sound
                // even on levels that play nothing: level 2 plays the small ice break, and every
                // other level stays silent.
                SoundPlayed = true;
                switch (GameData.SharedData.PlayingLevel)
                {
                    case 1:
                        break;
                    case 2:
                        GameSounds.SharedGameSounds.PlayIceBreakSmall();
                        break;
                }
            }
        }

        private void CleanAll()
        {
            RemoveSpriteAndBody();
        }

        public int CompareTo(BreakableWallPiece other)
        {
            return this.BreakableGroup.CompareTo(other.BreakableGroup);
        }
    }
}
