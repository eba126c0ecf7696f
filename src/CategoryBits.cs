namespace Alien
{
    /// <summary>
    /// Collision category bits, the values of GameBody's CollisionCategory constants.
    /// </summary>
    public enum CategoryBits
    {
        Alien = GameBody.CollisionCategoryCharacter,
        Item = GameBody.CollisionCategoryGameCollectables,
        ActionTrigger = GameBody.CollisionCategoryActionTrigger
    }
}
