/*
 * A static lava body that plays a row animation and sinks any character that touches it. On
 * contact the character is frozen and made kinematic, pushed downward 0.2 s later, and returned to
 * its start 3 s after that. TouchingCharacter and IsSinking carry the state between these timed
 * steps, so one character is handled at a time.
 */
using Box2D.Dynamics;
using Box2D.Common;
using Cocos2D;

namespace Alien
{
		public class Lava : NodeObject
		{
						const float SinkDelay = .4f;
						const float LavaVelocity = .1f;
						const float AnimDistanceWithBody = -.01f;
						const float MinLiftTime = .5f;
						const float SinkSpeed = -2.5f;

						private int AnimColumns {
								get;
								set;
						}

						private float AnimColumnScale {
								get;
								set;
						}

						public LavaAnimation Animation {
								get;
								private set;
						}

						private Character TouchingCharacter;
						private bool IsSinking;

						public override b2BodyType Getb2BodyType ()
						{
								return b2BodyType.b2_staticBody;
						}

						public override void OnStageStart ()
						{
								StartAnimation ();
						}

						/// <summary>
						/// The animation is created when the stage is created and started only when
						/// the stage starts; AddAnimation creates it at most once.
						/// </summary>
						public override void OnStageCreate ()
						{
								AddAnimation ();
						}

						public Lava (GameObjectParameters param, int columns, float scale) : base(BodyType.VolcanoLava, param)
						{
								AnimColumns = columns;
								AnimColumnScale = scale;
						}

						private void AddAnimation ()
						{
								if (Animation == null) {
										Animation = new LavaAnimation (AnimColumns);
										Animation.ColumnScale = AnimColumnScale;
										Animation.Center = new CCPoint (-0.32f, -0.32f);
										AddChild (Animation);
								}
						}

						private void StartAnimation ()
						{
								if (Animation != null) {
										Animation.Start ();
								}
						}

						/// <summary>
						/// IsSinking becomes true only when SinkBody runs, 0.2 s after this
						/// contact.
						/// </summary>
						public override void OnImpactStart (ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
						{
								if (bodyNode.GameBodyType == BodyType.Character && !IsSinking) {
										TouchingCharacter = (Character)bodyNode.UserData;
										TouchingCharacter.OnLavaBeginContact ();
										TouchingCharacter.GetBody ().StopAllMotion ();
										TouchingCharacter.MakeKinematic ();
										this.ScheduleOnce (SinkBody, .2f);
								}
						}

						/// <summary>
						/// At 2.5 units per second for 3 s, the body moves about 7.5 units down
						/// before it is reset.
						/// </summary>
						public void SinkBody (float delta)
						{
								IsSinking = true;
								TouchingCharacter.GetBody ().LinearVelocity = new b2Vec2 (0, SinkSpeed);
								this.ScheduleOnce (MoveCharacterBackToStart, 3.0f);
						}

						/// <summary>
						/// Clears the flag before moving the character, then calls the overload
						/// that takes the character and notifies it.
						/// </summary>
						public void MoveCharacterBackToStart (float delta)
						{
								IsSinking = false;
								MoveCharacterBackToStart (TouchingCharacter);
								TouchingCharacter.OnLavaSinkBody ();
						}
				}
}
