/*
 * Runs the ice stage: starting it starts the content and triggers one icicle's fall, while static
 * helpers move icicles between the current stage's Icicles list and one wait list shared by every
 * instance.
 */
using System.Collections.Generic;
using Cocos2D;

namespace Alien
{
	public class IceStage : Stage
	{
		public IceStage(GameContents content, StageStats stats):base(content, stats)
		{
			
		}

		public override void OnStart ()
		{
			Content.OnStart();
			ScheduleNextIcicle ();
		}

		public static void MoveIcicleToWaiting(Icicle waitIcicle)
		{
			IciclesWaitList.Add (waitIcicle);
			GameLayer.Instance.Stage.Content.Icicles.Remove (waitIcicle);
		}

		public static void MoveIcicleToActive(Icicle activeIcicle)
		{
			GameLayer.Instance.Stage.Content.Icicles.Add (activeIcicle);
			IciclesWaitList.Remove (activeIcicle);
		}

		public static void ScheduleNextIcicle()
		{
			lock(thisLock) {
				var icicle = RandomPicker.Pick<Icicle>(GameLayer.Instance.Stage.Content.Icicles);

				// A null pick is skipped, so no icicle falls on this call.
				if( icicle != null ) {
					icicle.StartIcifleFall ();
				}
			}
		}

		static readonly object thisLock = new object();
		private static List<Icicle> IciclesWaitList = new List<Icicle>();
	}
}
