/*
 * Menu layers that issue a background music command when they finish entering and again when they
 * exit; by default both commands keep the current music. GameMenuBackLayer adds a single back
 * button near the bottom-left corner, and pressing it calls the delegate given to its constructor.
 */
using Cocos2D;
using Microsoft.Xna.Framework;
using System;

namespace Alien
{
    /// <summary>
    /// Wrapper class around MenuScreen that implements the IBackgoundSound interface.
    /// </summary>
    public abstract class GameMenuLayer : MenuScreen, IBackgoundSound
    {
        public abstract void AddNodes();
        public abstract void RemoveNodes();

        public override void OnEnterTransitionDidFinish()
        {
            base.OnEnterTransitionDidFinish();
            // The command runs only after the enter transition has finished, not when the layer
            // first enters.
            GameSounds.SharedGameSounds.RunBackgroundMusicCommand(GetMusicCommandOnEnter());
        }

        public override void OnExit()
        {
            base.OnExit();
            GameSounds.SharedGameSounds.RunBackgroundMusicCommand(GetMusicCommandOnExit());
        }


        public virtual BackGroundMusicCommand GetMusicCommandOnEnter()
        {
            return BackGroundMusicCommand.KeepCurrent;
        }

        public virtual BackGroundMusicCommand GetMusicCommandOnExit()
        {
            return BackGroundMusicCommand.KeepCurrent;
        }
    }

    /// <summary>
    /// GameMenuLayer that only contains a button to go back to the previous
    /// scene.  The actual implementation of the button is left to the caller.
    /// </summary>
    public sealed class GameMenuBackLayer : GameMenuLayer
    {
        private const string FilenameBackDefault = "menu_back_default";
        private const string FilenameBackPressed = "menu_back_pressed";
        private const float Padding = 5; // pixels

        public delegate void OnBackNodePressed();
        private OnBackNodePressed Selector { get; set; }

        public override void AddNodes()
        {
            CCMenuItemImage back = new CCMenuItemImage(GetImagePath(FilenameBackDefault),
                GetImagePath(FilenameBackPressed),
                OnBackPressed);

            CCMenu returnToLevelSelect = new CCMenu(back);
            // The menu is placed half the button's size plus 5 px from the origin; an 80×40 button
            // puts it at (45,25).
            returnToLevelSelect.PositionX = back.ContentSize.Width / 2 + Padding;
            returnToLevelSelect.PositionY = back.ContentSize.Height / 2 + Padding;
            AddChild(returnToLevelSelect);
        }

        public override void RemoveNodes()
        {
            // This type only adds nodes, so callers must never call RemoveNodes on it.
            throw new NotImplementedException("Not implemented because nodes are never removed.");
        }

        public GameMenuBackLayer(OnBackNodePressed selector)
        {
            this.Selector = selector;
        }

        private void OnBackPressed(Object sender)
        {
            // Selector is called without a null check, so the constructor must be given a
            // delegate.
            Selector();
        }
    }
}
