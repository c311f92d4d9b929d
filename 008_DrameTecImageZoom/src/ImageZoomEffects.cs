namespace DrameTec.ImageZoom
{
    /// <summary>
    /// ImageZoom component available effects
    /// </summary>
    public enum ImageZoomEffects
    {
        /// <summary>
        /// "Fading" effect. The zoomed image is faded when displayed.
        /// </summary>
        Fading,
        /// <summary>
        /// "Zooming" effect. The zoomed image is zoomed when displayed.
        /// </summary>
        Zooming
    }

    /// <summary>
    /// ImageZoom component available positions
    /// </summary>
    public enum ImageZoomPositions
    {
        /// <summary>
        /// The zoomed image is displayed in the center of the screen.
        /// </summary>
        SCREEN_CENTER,
        /// <summary>
        /// The zoomed image is displayed exactly over the original thumbnail image.
        /// </summary>
        IMAGE_CENTER,
        /// <summary>
        /// The zoomed image is displayed relative to the thumbnail image. The "RelativeMarginLeft", "RelativeMarginTop", "RelativeMarginRight" and "RelativeMarginBottom" properties can be used to set the relative position.
        /// </summary>
        RELATIVE
    }
}
