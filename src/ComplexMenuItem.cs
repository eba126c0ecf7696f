/*
 * Menu button for one stage of a level. It shows a button background chosen by lock state, the
 * stage number as four digits, and three medals filled from the left up to the saved score. The
 * constructor builds the button first, because ContentSize and the anchor adjustments depend on
 * it. It then adds the number and the medals, and Calibrate places them below the button and
 * shifts everything by half the button size. Setting Level re-reads the lock state and the score.
 * Selected and Unselected swap the button textures only while the stage is unlocked.
 */
using System;
using System.Collections.Generic;
using System.IO;

using Cocos2D;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;


namespace Alien
{
    public class ComplexMenuItem : CCMenuItem
    {
        private const string MenuFolder = "Menu";

        private const string FilenameButtonDefault = "menu_button_default";
        private const string FilenameButtonPressed = "menu_button_pressed";
        private const string FilenameButtonDisabled = "menu_button_disabled";
        private const string FilenameMedalFilled = "menu_medal_filled";
        private const string FilenameMedalHollow = "menu_medal_hollow";

        private const int ButtonOrderZ = -1;
        private const int NumberOrderZ = 0;
        private const int MedalOrderZ = 0;

        private const float ButtonAnchorDiff = 0.5f;

        private List<CCSprite> MedalSprites { get; set; }
        /// <summary>
        /// Half the button's size, used to move children from the button's corner to its centre;
        /// for example a 100×60 button gives 50 and 30. Button must exist before these are read.
        /// </summary>
        private float AdjustmentToButtonAnchorX { get { return ButtonAnchorDiff * Button.ContentSize.Width; } }
        private float AdjustmentToButtonAnchorY { get { return ButtonAnchorDiff * Button.ContentSize.Height; } }
        private NumberSprite Number { get; set; }
        private CCSprite Button { get; set; }

        private CCTexture2D MedalFilledTexture { get; set; }
        private CCTexture2D MedalHollowTexture { get; set; }
        private CCTexture2D ButtonDefaultTexture { get; set; }
        private CCTexture2D ButtonPressedTexture { get; set; }
        private CCTexture2D ButtonDisabledTexture { get; set; }

        private int score;
        private int level;
        private int stage;

        /// <summary>
        /// The setter calls Update, which refreshes the lock state and the medals; the constructor
        /// writes the field directly, because Update would fail before the sprites exist.
        /// </summary>
        public int Level
        {
            get { return level; }
            set { level = value; Update(); }
        }
        public int Stage
        {
            get { return stage; }
            private set { stage = value; }
        }
        public int Score
        {
            get { return score; }
            private set { score = value; }
        }

        private static string GetImagePath(string image)
        {
            return Path.Combine(MenuFolder, image);
        }

        private bool ItemLocked
        {
            // The lock state is asked for on each access and never cached, so it follows changes
            // in the game data.
            get { return GameData.SharedData.StageIsLocked(Level, Stage); }
        }

        public ComplexMenuItem(int level, int stage, Action<object> selector)
            :base(selector)
        {
            this.level = level;
            this.stage = stage;
            // The score is read before InitMedalSprites, which fills the medals from it.
            this.score = ScoreKeeper.Instance.GetScoreFor(level, stage);
            InitButtonSprites();
            InitNumberSprites();
            InitMedalSprites();
            Calibrate();
        }

        private void InitNumberSprites()
        {
            Number = NumberSprite.GetNumberWithFourDigits(Stage);
            AddChild(Number, NumberOrderZ);
        }

        private void InitButtonSprites()
        {
            ButtonDefaultTexture = CacheManager.GetSpriteWithDefaults(GetImagePath(FilenameButtonDefault)).Texture;
            ButtonPressedTexture = CacheManager.GetSpriteWithDefaults(GetImagePath(FilenameButtonPressed)).Texture;
            ButtonDisabledTexture = CacheManager.GetSpriteWithDefaults(GetImagePath(FilenameButtonDisabled)).Texture;

            // With the anchor at zero, the button's position is its bottom-left corner; copying
            // its size to the item gives the menu item the button's area.
            Button = new CCSprite(ItemLocked ? ButtonDisabledTexture : ButtonDefaultTexture);
            Button.AnchorPoint = CCPoint.Zero;
            AddChild(Button, ButtonOrderZ);
            ContentSize = Button.ContentSize;
        }

        private void InitMedalSprites()
        {
            MedalFilledTexture = CacheManager.GetSpriteWithDefaults(GetImagePath(FilenameMedalFilled)).Texture;
            MedalHollowTexture = CacheManager.GetSpriteWithDefaults(GetImagePath(FilenameMedalHollow)).Texture;
            MedalSprites = new List<CCSprite>();

            // There are always three medals, so only scores from 0 to 3 map onto the list.
            for (int i = 0; i < 3; i++)
            { 
                MedalSprites.Add(new CCSprite(MedalHollowTexture));
            }

            // At construction the medals are filled whether or not the stage is locked; Update
            // later leaves them all hollow for a locked stage.
            for (int i = 0; i < Score; i++)
            {
                MedalSprites[i].Texture = MedalFilledTexture;
            }

            foreach (CCSprite spr in MedalSprites)
            {
                AddChild(spr, MedalOrderZ);
            }
        }

        private void Calibrate()
        {
            CalibrateMedalSprites();
            CalibrateNumberSprite();
            CalibratePositionToButtonAnchor();
        }

        private void CalibrateMedalSprites()
        {
            // Example: with 20×20 medals and the button at (0,0), the medals start at (-20,-25),
            // (0,-25) and (20,-25); after a 100×60 button's adjustment they end at (30,5), (50,5)
            // and (70,5).
            float PictureSizeX = MedalHollowTexture.ContentSize.Width;
            float PictureSizeY = MedalHollowTexture.ContentSize.Height;
            float PositionX = Button.PositionX - PictureSizeX;
            float PositionY = Button.PositionY - PictureSizeY * 1.25f;

            //Each loop add a new picture
            foreach(CCSprite spr in MedalSprites)
            {
                spr.PositionX = PositionX;
                spr.PositionY = PositionY;
                
                PositionX = PositionX + PictureSizeX;
            }
        }

        private void CalibrateNumberSprite()
        {
            Number.CenterX = this.PositionX;
            Number.CenterY = Number.Height * 0.2f;
        }
        
        private void CalibratePositionToButtonAnchor()
        {
            foreach(CCSprite spr in MedalSprites)
            {
                spr.PositionX += this.AdjustmentToButtonAnchorX;
                spr.PositionY += this.AdjustmentToButtonAnchorY;
            }

            Number.CenterX += this.AdjustmentToButtonAnchorX;
            Number.CenterY += this.AdjustmentToButtonAnchorY;
        }

        private void Update()
        {
            this.Button.Texture = !ItemLocked ? ButtonDefaultTexture : ButtonDisabledTexture;
            this.Enabled = !ItemLocked;

            UpdateMedalSpritesToDefault();

            // A locked item keeps all medals hollow.
            if (this.Enabled)
            {
                UpdateMedalSpritesToScore();
            }
        }

        private void UpdateMedalSpritesToDefault()
        {
            foreach (CCSprite spr in MedalSprites)
            {
                spr.Texture = MedalHollowTexture;
            }
        }

        private void UpdateMedalSpritesToScore()
        {
            // The score is read again here, so a result saved after construction shows up.
            Score = ScoreKeeper.Instance.GetScoreFor(Level, Stage);

            for (int i = 0; i < Score; i++)
            {
                MedalSprites[i].Texture = MedalFilledTexture;
            }
        }

        public override void Selected()
        {
            // The lock is checked again at the moment of selection, so a stage unlocked since the
            // last Update responds right away.
            this.Enabled = !ItemLocked;

            if (this.Enabled)
            {
                base.Selected();
                this.Button.Texture = ButtonPressedTexture;
            }
        }

        public override void Unselected()
        {
            // This relies on Enabled as set by Selected or Update; a locked item keeps its
            // disabled texture.
            if (this.Enabled)
            {
                base.Unselected();
                this.Button.Texture = ButtonDefaultTexture;
            }
        }
    }
}
