/*
 * Collectable that reports a fragment pickup to the listener and plays a sound on every contact
 * start; unlike Crystal it does not check Collected, so each new contact reports again.
 */
using Box2D.Collision.Shapes;
using Box2D.Dynamics;
using Cocos2D;
using Microsoft.Xna.Framework;


namespace Alien
{
    public class Fragment : GameCollectable
    {
        public Fragment(GameObjectParameters parameters)
            : base(BodyType.Fragment, parameters)
        {
        }

        public override void OnImpactStart(ContactListener listener, GameBody pObject, b2Fixture pFixtureExternal, b2Fixture pFixtureInteral)
        {
            listener.OnFragmentCollected();

            GameSounds.SharedGameSounds.PlaySoundAlienGetFragment();
        }
    }
}
