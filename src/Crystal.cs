/*
 * Collectable crystal that reacts to its first contact. It marks itself collected, bursts a few
 * star particles tinted for its variant, plays the collection sound, removes itself, and tells the
 * listener. The particle colours are set at stage start by SetExplosion, which picks the
 * end-colour variation by comparing the sprite name with the three crystal names.
 */
using Box2D.Dynamics;
using Cocos2D;
using Microsoft.Xna.Framework;

namespace Alien
{
    public class Crystal : GameCollectable
    {
        private const string Crystal1 = "Crystal1";
        private const string Crystal2 = "Crystal2";
        private const string Crystal3 = "Crystal3";

        /// <summary>
        /// These colour structs start at zero, and the end colours stay zero when the sprite name
        /// matches none of the three names.
        /// </summary>
        private CCColor4F startColor;
        private CCColor4F startColorVar;
        private CCColor4F endColor;
        private CCColor4F endColorVar;

        public Crystal(GameObjectParameters param)
            : base(BodyType.Crystal, param)
        {
        }

        private void SetExplosion()
        {
            this.startColor.R = 255.0f;
            this.startColor.G = 215.0f;
            this.startColor.B = 0.0f;
            this.startColor.A = 255.0f;

            this.startColorVar.R = 0f;
            this.startColorVar.G = 0f;
            this.startColorVar.B = 0f;
            this.startColorVar.A = 0f;

            // The three variants share the start colour and end colour, and differ only in the
            // end-colour variation: Crystal1 varies R and B, Crystal2 only R, Crystal3 R and G.
            // The name comparison is exact and case-sensitive.
            if (this.imagespritename.Equals(Crystal1))
            {
                this.endColor.R = 255.0f;
                this.endColor.G = 227.0f;
                this.endColor.B = 77.0f;
                this.endColor.A = 0f;

                this.endColorVar.R = 1f;
                this.endColorVar.G = 0f;
                this.endColorVar.B = 1f;
                this.endColorVar.A = 0f;
            }

            if (this.imagespritename.Equals(Crystal2))
            {
                this.endColor.R = 255.0f;
                this.endColor.G = 227.0f;
                this.endColor.B = 77.0f;
                this.endColor.A = 0f;

                this.endColorVar.R = 1f;
                this.endColorVar.G = 0f;
                this.endColorVar.B = 0f;
                this.endColorVar.A = 0f;
            }

            if (this.imagespritename.Equals(Crystal3))
            {
                this.endColor.R = 255.0f;
                this.endColor.G = 227.0f;
                this.endColor.B = 77.0f;
                this.endColor.A = 0f;

                this.endColorVar.R = 1f;
                this.endColorVar.G = 1f;
                this.endColorVar.B = 0f;
                this.endColorVar.A = 0f;
            }
        }

        public override void OnStageStart()
        {
            base.OnStageStart();
            this.SetExplosion();
        }

        public override void OnImpactStart(ContactListener listener, GameBody impactNode, b2Fixture pFixtureExternal, b2Fixture pFixtureInteral)
        {
            // The Collected flag makes later contacts do nothing while removal is still pending.
            if (!this.Collected)
            {
                CCLog.Log("Crystal Collected");

                this.Collected = true;

                // The burst reads Position and the sprite container's ZOrder, so it is created
                // before RemoveFromGame.
                this.CreateStarExplosion();

                GameSounds.SharedGameSounds.PlayCrystalCollection();
                this.RemoveFromGame();

                listener.OnCrystalCollected();
            }
        }

        private void CreateStarExplosion()
        {
            // Eight particles are emitted over 0.05 s and each lives 0.1 s; AutoRemoveOnFinish
            // takes the emitter out of the scene afterwards.
            CCParticleExplosion emitter = new CCParticleExplosion();

            emitter.Texture = GameLayer.Instance.TextureStar;

            emitter.Position = this.Position;
            emitter.Life = 0.1f;
            emitter.TotalParticles = 8;
            emitter.Scale = 1.5f;
            emitter.Duration = 0.05f;
            emitter.Speed = 100f;
            emitter.AutoRemoveOnFinish = true;

            emitter.StartColor = this.startColor;
            emitter.StartColorVar = this.startColorVar;

            emitter.EndColor = this.endColor;
            emitter.EndColorVar = this.endColorVar;

            emitter.ZOrder = this.SpriteContainer.ZOrder;

            // The emitter is added to the parent, not to the crystal, so it stays in the scene
            // when the crystal is removed.
            Parent.AddChild(emitter);
        }
    }
}
