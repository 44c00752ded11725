namespace ZendaVan
{
    /// <summary>
    /// Navigates web feed items relative to a current selection.
    /// </summary>
    public interface WebFeedView
    {
        //Gets the first webfeed item ever
        WebFeedItem FirstItem();
        //Gets the currently selected webfeed item
        WebFeedItem GetItem();
        //gets the next webfeed item relative to the currently selected
        WebFeedItem NextItem();
        /// <summary>
        /// Gets the previous webfeed item relative to the currently selected.
        /// </summary>
        WebFeedItem PrevItem();
        //Checks to see if theres a newer webfeed item
        bool HasNext();
        //Checks to see if theres an older webfeed item
        bool HasPrev();
        /// <summary>
        /// Reports whether the feed view allows changes.
        /// </summary>
        bool IsReadOnly();
    }
}
