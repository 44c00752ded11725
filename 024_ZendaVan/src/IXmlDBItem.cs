namespace ZendaVan {
    /// <summary>
    /// Item stored in an XML bookmark store, identified by a string id.
    /// </summary>
    interface IXmlDBItem<T> {
        string GetId();
        /// <summary>
        /// Copies the state of obj into this item.
        /// </summary>
        void Copy(T obj);
    }
}
