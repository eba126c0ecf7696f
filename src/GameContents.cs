/*
 * Holds a level's game objects, character, borders and follow camera under one node. Objects are
 * first registered in a private list, then AddGameObjectsToLevel attaches each one that has a
 * sprite either to the batch layer or directly as a child; OnCreate and OnStart forward stage
 * events to every registered object. SetupFollowCamera reads Character and the four borders, so
 * they must be set before it, and GameStart needs the camera it creates.
 */
using System;
using System.Collections.Generic;
using Cocos2D;
using Microsoft.Xna.Framework;
using Box2D.Dynamics;
using Box2D.Common;

namespace Alien
{
	public class GameContents : CCNode
	{
		private Character character;

		private List<IGameObject> GameObjects { get; set; }

		public BatchNodeLayer BatchDrawLayer { get; set; }

		public InteractablesCollection Interactables { get; private set; }

		public List<Icicle> Icicles { get; private set; }

		public ZoomCCFollow ZoomFollow { get; private set; }

		/// <summary>
		/// Recounted on each read by scanning the whole list; objects that do not implement
		/// IHasBody are skipped.
		/// </summary>
		public int CrystalCount
		{
			get
			{
				int count = 0;

				foreach (IGameObject obj in GameObjects) 
				{
					IHasBody bodyObject = obj as IHasBody;
					
					if (bodyObject != null && bodyObject.GetBodyType() == BodyType.Crystal)
					{
						count++;
					}
				}

				return count;
			}
		}

		public Character Character 
		{
			get
			{
				return character;
			}

			set
			{
				// Replacing the character detaches the old one first, so only one is a child; the
				// new one is added at the character depth.
				if (character != null) 
				{
					RemoveChild(character);
				}

				character = value;
				AddChild(character, Constants.DepthCharacter);
			}
		}

		public Border BorderTop { get; set; }
		public Border BorderBottom { get; set; }
		public Border BorderLeft { get; set; }
		public Border BorderRight { get; set; }

		public GameContents ()
		{
			Interactables = new InteractablesCollection();
			GameObjects = new List<IGameObject> ();
			Icicles = new List<Icicle> ();
			BatchDrawLayer = new BatchNodeLayer (this);
		}

		public void AddInteractable(PlayerInteractable interactable, IGameObject gameobject)
		{
			Interactables.AddInteractable(interactable);
			AddGameObject (gameobject);
		}

		public void AddBreakableIcicle(Icicle icicle)
		{
			// Both checks keep repeated calls from registering the same icicle twice in either
			// list.
			if (!Icicles.Contains (icicle))
			{
				Icicles.Add (icicle);
			}
	
			if (!GameObjects.Contains(icicle))
			{
				AddGameObject (icicle);
			}
		}

		public void AddGameObject(IGameObject obj)
		{
			GameObjects.Add (obj);
		}

		public void AddGameObjectsToLevel()
		{
			foreach (IGameObject gameOb in GameObjects) 
			{
				if (gameOb.HasSprite()) 
				{
					CCNode cNode = (CCNode)gameOb;

					Logger.Print (GetType (), "Item Is A Batch Node: " + gameOb.GetIsBatchItem ());

					// Only batch items drawn below the character go to the batch layer; for
					// example, a batch item whose ZOrder equals DepthCharacter is added as a
					// regular child instead.
					if (gameOb.GetIsBatchItem() && cNode.ZOrder < Constants.DepthCharacter) 
					{
						Logger.Print(GetType(), "Adding as batch node item: \"" + gameOb.GetName() + "\"");
						BatchNodeLayer.AddNode (cNode, cNode.ZOrder);
					}
					else 
					{
						Logger.Print(GetType(), "Adding as regular item: \"" + gameOb.GetName() + "\"");
						AddChild (cNode, cNode.ZOrder);
					}

					gameOb.SetParent();
				}
			}
		}

		public void RemoveGameObject(IGameObject obj)
		{
			bool contains = GameObjects.Remove (obj);
			
			// Objects not in the list are ignored, so a second call for the same object does
			// nothing.
			if (contains) 
			{
				if(obj.HasSprite())
				{
					RemoveChild((CCNode)obj);
				}
			}
		}

		public IGameObject GetGameObjectByIndex(int index)
		{
			// The list indexer throws ArgumentOutOfRangeException for an index outside the list.
			return GameObjects [index];
		}

		public List<IGameObject> GetGameObjectsByType(BodyType type)
		{
			List<IGameObject> objectList = new List<IGameObject> ();

			foreach (IGameObject obj in GameObjects) 
			{
				if (obj.GetBodyType () == type) 
				{
					objectList.Add (obj);
				}
			}

			return objectList;
		}

		public IGameObject GetGameObjectByRubeIndex(int index)
		{
			// Returns the first match in registration order, or null when none matches.
			foreach (IGameObject obj in GameObjects) 
			{
				if(obj.GetBody().RUBEIndex == index)
				{
					return obj;
				}
			}

			return null;
		}

		public IGameObject GetGameObjectByName(string objectName)
		{
			foreach (IGameObject obj in GameObjects) 
			{
				// Names are compared exactly with string.Equals; the first match in registration
				// order wins.
				if(obj.GetName().Equals(objectName))
				{
					return obj;
				}
			}

			return null;
		}

		public void SetupFollowCamera(IZoomTarget firstTarget)
		{
			ZoomFollow = new ZoomCCFollow (Character, firstTarget, BorderTop, BorderRight, BorderBottom, BorderLeft);
			RunAction (ZoomFollow);

		}

		public void GameStart()
		{
			ZoomFollow.OnStageStart ();
		}

		public void OnStart()
		{
			foreach(IGameObject obj in GameObjects)
			{
				obj.OnStageStart ();
			}
		}

		public void OnCreate()
		{
			foreach(IGameObject obj in GameObjects)
			{
				obj.OnStageCreate();
			}
		}
	}
}
