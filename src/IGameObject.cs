/*
 * Contract for game objects: access to the physics body and its kind, stage start and create
 * hooks, placement, and batch and parent setup.
 */
namespace Alien
{
	#region IGameObject

	/// <summary>
	/// Provide Interface to GameObject base class
	/// </summary>
	public interface IGameObject
	{
		GameBody				GetBody ();
		BodyType				GetBodyType ();
		string					GetName ();

		bool					HasSprite ();

		void					OnStageStart ();
		void					OnStageCreate ();

		void					SetPositionAndAngle (float X, float Y, float A);
		bool					GetIsBatchItem ();

		void					SetParent ();
		#endregion
	} 
}
