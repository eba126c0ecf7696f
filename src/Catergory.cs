namespace Alien
{
    /// <summary>
    /// Collision category of the zoom zones.
    /// </summary>
    public enum Catergory
    {
        Zoom = GameBody.CollisionCategoryZoomZone
    }
}
