/*
 * Shows sound and voice toggles over a background panel. The four on/off sprites load in the
 * constructor. The first AddNodes builds the two-item menu and positions the background from the
 * items' spacing, and later calls reuse both. Each toggle swaps its item's image and flips the
 * matching GameData flag; the sound toggle also toggles the background music.
 */
using System;
using System.Linq;

using Android.App;
using Android.Content;
using Android.OS;
using Android.Runtime;
using Android.Views;
using Android.Widget;

using Cocos2D;
using CocosDenshion;

namespace Alien
{
	public sealed class GameMenuOptionLayer : GameMenuLayer
	{
		#region Fields and Properties

		private const string FilenameVoiceOn = "menu_voice_on";
		private const string FilenameVoiceOff = "menu_voice_off";

		private const string FilenameSoundOn = "menu_sound_on";
		private const string FilenameSoundOff = "menu_sound_off";

		private const string FilenameBg = "menu_option_bg";

		private bool NodesAdded { get; set; }
		private CCSprite SoundOn { get; set; }
		private CCSprite SoundOff { get; set; }
		private CCSprite VoiceOn { get; set; }
		private CCSprite VoiceOff { get; set; }
		private CCSprite Background { get; set; }
		private CCMenu optionMenu;

		#endregion

		public GameMenuOptionLayer ()
		{
			SoundOn = GetSpriteFromImage (MenuScreen.GetImagePath(FilenameSoundOn));
			SoundOff = GetSpriteFromImage (MenuScreen.GetImagePath(FilenameSoundOff));

			VoiceOn = GetSpriteFromImage (MenuScreen.GetImagePath(FilenameVoiceOn));
			VoiceOff = GetSpriteFromImage (MenuScreen.GetImagePath(FilenameVoiceOff));
		}

		public override void AddNodes()
		{
			if (optionMenu == null)
			{
				var size = CCDirector.SharedDirector.WinSize;
				// Items start with no image paths; NormalImage is set from the current flag. The
				// sound item sits above the menu origin and the voice item below, each offset by
				// PaddingUnit/1.5 plus half its height. With 60-unit items that is 6.67 + 30 =
				// 36.67.
				var SoundItem = new CCMenuItemImage (null, null, null, OnSoundPressed);
				SoundItem.NormalImage = GameData.SharedData.SoundFxOn ? SoundOn : SoundOff;
				SoundItem.PositionY = PaddingUnit / 1.5f + SoundItem.ContentSize.Height / 2;

				var VoiceItem = new CCMenuItemImage (null, null, null, OnVoicePressed);
				VoiceItem.NormalImage = GameData.SharedData.VoiceFxOn ? VoiceOn : VoiceOff;
				VoiceItem.PositionY = - (PaddingUnit / 1.5f + VoiceItem.ContentSize.Height / 2);

				optionMenu = new CCMenu (SoundItem, VoiceItem);
				optionMenu.PositionX = size.Width / 2;
				// The menu sits 50 units plus one item height below the top, then scaled by 0.9.
				// For a 480 window and 60-unit item: (480 - 50 - 60) * 0.9 = 333.
				optionMenu.PositionY = size.Height - 50 - SoundItem.ContentSize.Height;
				optionMenu.PositionY *= 0.9f;
			}

			// offsetY is the menu's Y minus half the summed gaps between consecutive children.
			// With items at +36.67 and -36.67 the gap is 73.33, so the background goes to 333 -
			// 36.67 = 296.3.
			if (Background == null) 
			{
				var size = CCDirector.SharedDirector.WinSize;
				var offsetY = 0f;
				var children = optionMenu.Children;

				if (children.Count > 0) 
				{
					offsetY = optionMenu.PositionY;
					var allOffset = 0f;
					for (int i = 0; i < children.Count; i++) 
					{
						if(i + 1  < children.Count)
						{
							var offset = children[i].PositionY - children[i+1].PositionY;
							allOffset += offset;
						}
					}

					offsetY -= allOffset / 2;
				}

				Background = GetSpriteFromImage (MenuScreen.GetImagePath(FilenameBg));
				Background.PositionX = size.Width / 2;
				Background.PositionY = offsetY;
			}

			if (!NodesAdded)
			{
				AddChild (optionMenu, OrderZNodes);
				AddChild (Background, OrderZBackground);
				NodesAdded = true;
			}
		}
			
		private const int OrderZBackground = - 1;
		private const int OrderZNodes = 0;
		private const int PaddingUnit = 10;

		/// <summary>
		/// Keeps the menu and background so that reopening reuses them with their current images.
		/// </summary>
		public override void RemoveNodes ()
		{
			if (NodesAdded) 
			{
				optionMenu.RemoveFromParent ();
				Background.RemoveFromParent ();
				NodesAdded = false;
			}
		}

		/// <summary>
		/// The image is picked from the flag before it flips, so it shows the new state. If sound
		/// is on, the item shows SoundOff and the flag becomes false.
		/// </summary>
		private void OnSoundPressed(object sender)
		{
			var item = sender as CCMenuItemImage;

			if (item != null)
				item.NormalImage = GameData.SharedData.SoundFxOn ? SoundOff : SoundOn;

			GameData.SharedData.SoundFxOn = !GameData.SharedData.SoundFxOn;
			GameSounds.SharedGameSounds.ToggleBackgroundMusic ();
		}

		private void OnVoicePressed(object sender)
		{
			var item = sender as CCMenuItemImage;

			if (item != null)
				item.NormalImage = GameData.SharedData.VoiceFxOn ? VoiceOff : VoiceOn;

			GameData.SharedData.VoiceFxOn = !GameData.SharedData.VoiceFxOn;
		}
	}
}
