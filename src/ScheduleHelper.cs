using Cocos2D;

namespace Alien
{
    /// <summary>
    /// Pauses or resumes the schedules and actions of a node and of every node below it.
    /// </summary>
    public static class ScheduleHelper
    {
        public static void PauseRecursively(CCNode node)
        {
            node.PauseSchedulerAndActions();
            for (int i = 0; i < node.ChildrenCount; i++)
                PauseRecursively(node.Children[i]);
        }

        public static void ResumeRecursively(CCNode node)
        {
            node.ResumeSchedulerAndActions();
            for (int i = 0; i < node.ChildrenCount; i++)
                ResumeRecursively(node.Children[i]);
        }
    }
}
