/*
 * Base for game objects that pair a Cocos2D node with a Box2D body through GameBody. AddSprite
 * drops any old sprite, caches the image unless the object is a batch item, and wraps the new
 * sprite in a SpriteHolder. The constructor hands itself to GameBody.InitWithWorld, or SetBody
 * builds a body later through BodyFactory; the body's UserData then points back here and
 * OnAfterCreate runs. MakeStatic, MakeKinematic, UnStickObject and the parameterless
 * MoveBackToStart defer their work by 0.1 seconds through ScheduleOnce. Impact, stage and creation
 * hooks are empty virtuals for subclasses.
 */
using System.Collections.Generic;
using Box2D.Common;
using Box2D.Dynamics;
using Cocos2D;
using Microsoft.Xna.Framework.Graphics;

namespace Alien
{
	public abstract class NodeObject : CCNode, IHasBody, IGameObject
	{
		public float OffSetAngle;
		private GameBody gamebody;
		protected ImpactSound Sound;
		protected string imagespritename = "";

		public event OnObjectStopMoving ObjectStopMoving;

		public abstract b2BodyType Getb2BodyType();

		/// <summary>
		/// Returns true even when no sprite is attached.
		/// </summary>
		public bool HasSprite()
		{
			return true;
		}

		public virtual void OnAfterCreate()
		{
		}

		public virtual void OnAfterAddSprite()
		{
		}

		public bool IsBatchItem { get; set; }

		public bool GetIsBatchItem()
		{
			return IsBatchItem;
		}

		public void SetParent()
		{
			// Parenting is delegated to the sprite holder; with no sprite the method only logs the
			// node name.
			if (SpriteContainer != null)
			{
				SpriteContainer.SetParent();
				return;
			}
			CCLog.Log("No Parent: " + Name);
		}

		public NodeObject(BodyType type, GameObjectParameters gameparams)
		{
			ObjectBodyType = type;
			if (gameparams != null)
			{
				// With null parameters no name, sound or body is set up; the single-argument
				// constructor takes this path.
				Name = gameparams.Name;
				Sound = GameSounds.SharedGameSounds.GetImpactSound(gameparams.Sound);
				GameBody.InitWithWorld(this, gameparams);
			}
		}

		public NodeObject(BodyType type) : this(type, null)
		{
		}

		public string GetName()
		{
			// Returns the string "null" instead of a null reference for an unnamed node.
			if (Name == null)
			{
				return "null";
			}
			return Name;
		}

		public void SetPositionAndAngle(float X, float Y, float Angle)
		{
			PositionX = X;
			PositionY = Y;
			// The angle goes straight to Rotation, which Cocos2D measures in degrees.
			Rotation = Angle;
		}

		public virtual string SpriteFileName
		{
			get { return imagespritename; }
			set { imagespritename = value; }
		}

		public virtual bool IsSensor(bool isSensor)
		{
			return false;
		}

		public virtual b2Filter GetFilter()
		{
			return GameBody.GetDefaultFilter();
		}

		public virtual void SetShape(b2FixtureDef fixtureDef, b2Vec2[] vertices)
		{
			GameBody.SetDefaultShape(fixtureDef, vertices);
		}

		public virtual void SetShape(b2FixtureDef fixtureDef, float radius)
		{
			GameBody.SetDefaultShape(fixtureDef, radius);
		}

		public virtual void OnStageStart()
		{
		}

		public virtual void OnStageCreate()
		{
		}

		public void RemoveBody()
		{
			if (gamebody != null)
			{
				// Nulling afterwards makes repeat calls do nothing; methods that use gamebody
				// directly, such as Reset, need SetBody called again first.
				gamebody.RemoveBody();
				gamebody = null;
			}
		}

		public virtual bool IsAllowableParentObject(GameBody parent)
		{
			return false;
		}

		public BodyType GetBodyType()
		{
			return ObjectBodyType;
		}

		public GameBody GetBody()
		{
			return gamebody;
		}

		public void SetBody(GameObjectParameters gameparams, List<b2FixtureDef> fixtureDefs, bool isbullet)
		{
			gamebody = BodyFactory.CreateBody(this, gameparams, fixtureDefs, isbullet);
			AfterSetBody();
		}

		public void SetBody(GameObjectParameters gameparams, List<b2FixtureDef> fixtureDefs)
		{
			gamebody = BodyFactory.CreateBody(this, gameparams, fixtureDefs);
			AfterSetBody();
		}

		public void AfterSetBody()
		{
			// The Box2D side is linked back to this object before OnAfterCreate runs, so the hook
			// can use the link.
			gamebody.UserData = this;
			OnAfterCreate();
		}

		public BodyType ObjectBodyType { get; set; }

		public virtual void OnImpactEnd(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
		{
		}

		public virtual void OnImpactInternalStart(b2Fixture fixture)
		{
		}

		public virtual void OnImpactInternalEnd(b2Fixture fixture)
		{
		}

		public virtual void OnImpactStart(ContactListener listener, GameBody bodyNode, b2Fixture fixtureExternal, b2Fixture fixtureInternal)
		{
		}

		/// <summary>
		/// Scheduler callback form: the elapsed-time parameter is ignored.
		/// </summary>
		public void MoveBackToStart(float delta)
		{
			GetBody().MoveBackToStart();
		}

		public void MoveBackToStart()
		{
			// Defers the body reset by 0.1 seconds; the callback resolves to the float overload
			// above.
			ScheduleOnce(MoveBackToStart, 0.1f);
		}

		protected void AfterMoveBackToStart(float delta)
		{
			ObjectStopMoving();
		}

		public void MakeStatic()
		{
			ScheduleOnce(StaticObject, 0.1f);
		}

		public virtual void StaticObject(float delta)
		{
			gamebody.MakeStatic();
		}

		public void MakeKinematic()
		{
			ScheduleOnce(KinematicObject, 0.1f);
		}

		public virtual void KinematicObject(float delta)
		{
			gamebody.MakeKinematic();
		}

		public void UnStickObject()
		{
			// Schedules the float overload, which restores the body type the subclass reports
			// through Getb2BodyType.
			ScheduleOnce(UnStickObject, 0.1f);
		}

		public void UnStickObject(float delta)
		{
			gamebody.SetType(Getb2BodyType());
		}

		public void Reset()
		{
			// Runs at once, unlike MoveBackToStart(). Body motion and node actions stop first so
			// nothing moves the object after it is placed back.
			gamebody.StopAllMotion();
			StopAllActions();
			gamebody.MoveBackToStart();
		}

		protected virtual void InitSprite(CCPoint pos, float scale, float opacity, bool flipX, float angle, int zOrder)
		{
			CCSprite sprite = CacheManager.GetSpriteFromTexture(SpriteFileName, RAMPriority.High, true);
			// The holder receives position, scale, opacity, flip and angle; only the position is
			// applied to the sprite here.
			SpriteContainer = new SpriteHolder(sprite, SpriteFileName, pos, scale, opacity, flipX, angle);
			ZOrder = zOrder;
			sprite.SetPosition(pos.X, pos.Y);
			base.AddChild(sprite);
		}

		public void AddImageToCache()
		{
			// Caches the name stored in imagespritename, which the default SpriteFileName setter
			// fills during AddSprite.
			CacheManager.AddTexture(imagespritename, RAMPriority.High, true, GetBodyType(), GetPixelFormat());
		}

		public virtual SurfaceFormat GetPixelFormat()
		{
			return CacheManager.DefaultSurfaceFormat;
		}

		public virtual void AddImagesToCache()
		{
			AddImageToCache();
		}

		public CMCCNodeHolder GetSpriteHolder()
		{
			return SpriteContainer;
		}

		public virtual CCRect GetWorldBoundingBox()
		{
			return SpriteContainer.WorldBoundingBox;
		}

		public CMCCNodeHolder SpriteContainer { get; protected set; }

		public virtual void AddSprite(string spriteName, float scale, int zOrder, float opacity, CCPoint position, float angle, bool flipX)
		{
			// The order matters. The old sprite goes first, and the new name is set so
			// AddImagesToCache sees it. The image is cached unless the object is batched, and then
			// the sprite is built and the hook runs.
			RemoveSprite();
			SpriteFileName = spriteName;
			// Batch items skip per-object caching here.
			if (!IsBatchItem)
			{
				AddImagesToCache();
			}
			InitSprite(position, scale, opacity, flipX, angle, zOrder);
			OnAfterAddSprite();
		}

		public CCSprite GetSpriteFromImage(string spriteName)
		{
			return CacheManager.GetSpriteFromTexture(spriteName, RAMPriority.High, true, GetBodyType(), GetPixelFormat());
		}

		public void RemoveSprite()
		{
			if (SpriteContainer != null)
			{
				// Removes every child of this node, not only the sprite, with cleanup.
				RemoveAllChildrenWithCleanup(true);
				SpriteContainer = null;
			}
		}

		public void RemoveSpriteAndBody()
		{
			RemoveSprite();
			RemoveBody();
			// Detaches the node last, after the sprite and body are gone.
			RemoveFromParentAndCleanup(true);
		}

		public void MoveCharacterBackToStart(Character Char)
		{
			// Acts on the given character, not on this object. Its motion stops and its frame
			// resets at once, while the type restore and the move back both run 0.1 seconds later
			// through their schedules.
			Char.UnStickObject();
			Char.GetBody().StopAllMotion();
			Char.MoveBackToStart();
			Char.SetToDefaultFrame();
		}
	}
}
