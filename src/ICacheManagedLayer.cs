namespace Alien
{
	/// <summary>
	/// Layer whose children are added on enter and removed on exit.
	/// </summary>
	public interface ICacheManagedLayer
	{
		void AddChild (CMCCNodeHolder child, int zOrder);
		void RemoveChild(CMCCNodeHolder child, bool cleanup);

		// create for layers to add on enter & remove on exit events
		void OnEnter();
		void OnExit();
	}
}
