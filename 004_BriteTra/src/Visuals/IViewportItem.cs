namespace BriteTra.Visuals {
    /// <summary>
    /// Defines a Viewport item, ie. something that is drawn to the screen in the viewport
    /// supplied.
    /// </summary>
    public interface IViewportItem {
        /// <summary>
        /// Gets/sets the Viewport associated with this item.
        /// </summary>
        ViewportContext Context { get; set; }
        /// <summary>
        /// Gets/sets whether the Viewport needs to be redrawn.
        /// </summary>
        bool IsDirty { get; set; }
    }
}
