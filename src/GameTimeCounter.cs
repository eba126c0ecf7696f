/*
 * Counts a game clock down in tenth-second ticks driven by frame deltas. Update accumulates
 * elapsed time, and each tick lowers the sub-second digit from 9 toward 0, borrowing a second when
 * it wraps. After every tick the update handler receives the new seconds and sub-second values.
 * Once both are zero, the end handler is raised.
 */
namespace Alien
{
    public class GameTimeCounter
    {
        private const float TimeInterval = 0.1f;
        public delegate void TimeEndedHandler();
        public delegate void TimeUpdatedHandler(int secondsLeft, int subSecond);
        private event TimeEndedHandler timeEndedHandlers;
        private event TimeUpdatedHandler timeUpdatedHandlers;
        private float currentDeltaTime;
        private int secondsLeft;
        private int currentSubSecond;

        public GameTimeCounter(int secondsLeft, int currentSubSecond, TimeEndedHandler endHandler,
                               TimeUpdatedHandler updateHandler)
        {
            this.secondsLeft = secondsLeft;
            this.currentSubSecond = currentSubSecond;
            timeEndedHandlers += endHandler;
            timeUpdatedHandlers += updateHandler;
            currentDeltaTime = 0f;
        }


        public void Update(float dt)
        {
            currentDeltaTime += dt;
            UpdateTimeInterval();            
        }

        private void UpdateTimeInterval()
        {
            if (currentDeltaTime >= TimeInterval)
            {
                UpdateSubSecond();
                // The accumulator is reset to zero rather than reduced by the interval, so at most
                // one tick happens per Update and any excess is dropped: a dt of 0.25 gives one
                // tick and discards 0.15.
                currentDeltaTime = 0f;
            }
        }

        private void UpdateSubSecond()
        {
            
            if (currentSubSecond == 0)
            {
                // The wrap sets 9 only while seconds remain, and it checks secondsLeft before the
                // decrement below, so 1s:0 becomes 0s:9. At 0s:0 the digit stays 0 and the end
                // handler fires, again on every later tick.
                currentSubSecond = (secondsLeft > 0) ? 9 : secondsLeft;
                UpdateTimeLeftSecond();
            }
            else
            {
                currentSubSecond--;
            }
            if (timeUpdatedHandlers != null)
                timeUpdatedHandlers(secondsLeft, currentSubSecond);
        }

        private void UpdateTimeLeftSecond()
        {
            if (secondsLeft > 0)
            {
                secondsLeft--;
                return;
            }

            if (secondsLeft == 0 && timeEndedHandlers != null)
                timeEndedHandlers();                
        }

    }
}
