/*
 * Each tick, scheduled at a 0.033 interval, this stage tests one tracked character's body against
 * every registered platform's sensor fixture, sending overlapped platforms toward their stopper
 * and the rest back toward their start. OnStart clears the shared static list and character before
 * scheduling the check; AddSensorMover then fills them.
 */
using System.Collections.Generic;

namespace Alien
{
	public class MachineStage : Stage
	{
		public MachineStage (GameContents content, StageStats stats) : base(content, stats)
		{
		}

		public override void OnStart()
		{
			GameSounds.SharedGameSounds.StopAllSoundEffects();
			SensorMovers = new List<SensorMover>();
			CurrentCharacter = null;
			Content.OnStart();
			Schedule(CheckSensorMovers, 0.033f);
		}

		public static void CheckSensorMovers(float delta)
		{
			foreach(SensorMover mover in SensorMovers)
			{
				if(CurrentCharacter.GetBody().BodyOverLaps(mover.SensorFixture))
				{
					if(mover.MovingToInit)
					{
						mover.SetAtLocation();
					}
					// While already heading to the stopper, the platform carries the character and
					// settles on arrival; otherwise it starts only if not there and allowed to
					// move.
					if(mover.MovingToStopper)
					{
						mover.WhenCharacterMovingOnPlatform();
						if(mover.AtStopper())
						{
							mover.SetAtLocation();
						}
					}
					else if(!mover.AtStopper() && mover.CanMove){
						mover.MoveToStopper();
					}
				}
				else
				{
					if(mover.MovingToStopper)
					{
						mover.SetAtLocation();
					}
					if(mover.MovingToInit)
					{
						if(mover.AtInit())
						{
							mover.SetAtLocation();
						}
					}
					else if(!mover.AtInit() && mover.CanMove){
						mover.MoveToInit();
					}
				}
				if(mover.MovingToStopper || mover.MovingToInit)
				{
					mover.PlayRunSound();
				}
			}
		}

		public static void AddSensorMover(SensorMover mover, Character managedchar)
		{
			if(managedchar != null)
			{
				// Every call with a non-null character replaces the tracked one, so only the
				// latest character is checked.
				CurrentCharacter = managedchar;
				// Duplicates are skipped, so each mover is paused once, when first added.
				if(!SensorMovers.Contains(mover))
				{
					SensorMovers.Add(mover);
					mover.PauseMovement(0.5f);
				}
			}
		}

		public static List<SensorMover> SensorMovers = new List<SensorMover>();
		public static Character CurrentCharacter = null;
	}
}
