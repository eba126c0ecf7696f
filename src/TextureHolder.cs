/*
 * Records one cached texture together with its name, folder, memory priority, body type and
 * whether that priority may be lowered.
 */
using Cocos2D;

namespace Alien
{
		public class TextureHolder
		{
				private string spritename;
				private string foldername;
				private RAMPriority memorypriority;
				private bool canchangepriority;
				private CCTexture2D texture;
				private BodyType texturebodytype;
				private bool IsAnimated;
				
				public TextureHolder (string sname, string folder, bool isanimated, RAMPriority mempri, bool canchange, CCTexture2D txtre, BodyType bodytype)
				{
						spritename = sname;
						foldername = folder;
						memorypriority = mempri;
						canchangepriority = canchange;
						texture = txtre;
						texturebodytype = bodytype;
						IsAnimated = isanimated;
				}

				/// <summary>
				/// Leaves the folder null and the body type at its default; the priority starts at
				/// High and may be lowered.
				/// </summary>
				public TextureHolder (string sname, bool isanimated, CCTexture2D txtre)
				{
						spritename = sname;
						memorypriority = RAMPriority.High;
						canchangepriority = true;
						texture = txtre;
						IsAnimated = isanimated;
				}

				public string SpriteName {
						get{ return spritename; }
				}

				public string FolderName {
						get{ return foldername; }
				}

				public RAMPriority MemoryPriority {
						get{ return memorypriority; }
						set{ memorypriority = value; }
				}

				public CCTexture2D Texture {
						get{ return texture; }
				}

				public BodyType TextureBodyType {
						get{ return texturebodytype; }
				}

				public bool IsAnimatedFrame {
						get{ return IsAnimated; }
				}
				
				/// <summary>
				/// Lowers the priority's underlying value by one, stopping at 0, and does nothing
				/// when the priority is locked; the MemoryPriority setter ignores that lock.
				/// </summary>
				public void DownGradeMemory ()
				{
						if ((int)memorypriority > 0 && canchangepriority) {
				CCLog.Log("We are downgrading: " + SpriteName);
				memorypriority = (RAMPriority)((int)memorypriority - 1);
						}
				}
		}
}
