/*
 * Object that can be triggered while a character touches it. Contact callbacks keep a count of
 * touching Character bodies, and Activate starts a move only when that count is above zero and no
 * move is already running. A contact on a non-sensor fixture also hands the hit to the character.
 */
using Box2D.Dynamics;
using System.Collections.Generic;

namespace Alien
{
    public class Hitter : Mover, PlayerInteractable
    {
        private static readonly List<BodyType> TypesForActivation;

        /// <summary>
        /// Goes up by one on each begin contact with a Character body and down by one on each end
        /// contact, so it stays balanced only if every start is matched by an end.
        /// </summary>
        private int TouchingObjectCount { get; set; }

        static Hitter()
        {
            TypesForActivation = new List<BodyType> { BodyType.Character };
        }

        public Hitter(GameObjectParameters parameters)
            : base(BodyType.Hitter, parameters)
        {
        }


        public override bool IsAllowableParentObject(GameBody parent)
        {
            return parent.GameBodyType == BodyType.Mover || parent.GameBodyType == BodyType.SensorMover;
        }


        #region PlayerInteractable Members

        public bool Activate()
        {
            // The result tells the caller whether the press actually triggered a move.
            var canActivateObject = CanActivate;

            if (canActivateObject)
            {
                GameSounds.SharedGameSounds.PlayHitterSound();
                StartMoving(false);
            }

            return canActivateObject;
        }


        private bool CanActivate
        {
            get { return !IsMoving && TouchingObjectCount > 0; }
        }

        #endregion

        #region Sensor Methods

        /// <summary>
        /// Returns the caller's value unchanged, so each fixture keeps the sensor setting it was
        /// asked for instead of being forced to false.
        /// </summary>
        public override bool IsSensor(bool isSensor)
        {
            return isSensor;
        }

        #endregion

        #region Impact Methods

        public override void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            ResolveBeginContact(fixtureExternal, fixtureInternal);
        }


        public override void OnImpactEnd(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            ResolveEndContact(fixtureExternal, fixtureInternal);
        }

        private void ResolveBeginContact(b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            // Expects the other body's UserData to be an IHasBody, which is how AfterSetBody in
            // the game object classes sets it.
            var gameObject = (IHasBody)fixtureExternal.Body.UserData;
            var bodyType = gameObject.GetBodyType();
            if (TypesForActivation.Contains(bodyType))
            {
                TouchingObjectCount += 1;
            }


            // A character is handed to ResolveHitterContact only when it touches a non-sensor
            // fixture of this hitter; sensor fixtures only feed the count.
            if ((bodyType == BodyType.Character) && (!fixtureInternal.IsSensor))
            {
                var player = (Character)gameObject;
                player.ResolveHitterContact(this);
            }
        }

        private void ResolveEndContact(b2Fixture fixtureExternal, b2Fixture fixtureInternal)
        {
            var gameObject = (IHasBody)fixtureExternal.Body.UserData;
            var bodyType = gameObject.GetBodyType();
            if (TypesForActivation.Contains(bodyType))
            {
                TouchingObjectCount -= 1;
            }
        }

        #endregion

        #region IGameItem Members

        /// <summary>
        /// Empty override, so no base stage-start logic runs for a hitter.
        /// </summary>
        public override void OnStageStart()
        {
        }

        #endregion
    }
}
