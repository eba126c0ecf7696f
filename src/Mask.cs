namespace Alien
{
    /// <summary>
    /// Collision mask of the bodies a zoom zone meets.
    /// </summary>
    public enum Mask
    {
        Character = GameBody.CollisionCategoryCharacter
    }
}
