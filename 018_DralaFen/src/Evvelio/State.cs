namespace DralaFen.Evvelio
{
    //The status of the module communication
    //
    // "IB = InformationBlock"
    //
    // 0 = Start of IB
    // 1 = Validation process in progress
    // 2 = Length of the info block (service ID + user data)
    // 3 = User Data
    // 
    // 4 . Escape discard

    /// <summary>
    /// The status of the module communication.
    /// </summary>
    public enum State
    {
        /// <summary>
        /// Start of information block.
        /// </summary>
        IBStart = 0,

        /// <summary>
        /// Validation process in progress.
        /// </summary>
        IBValidation = 1,

        /// <summary>
        /// Length of the info block (service ID + user data).
        /// </summary>
        IBLength = 2,

        /// <summary>
        /// User Data
        /// </summary>
        IBData = 3,

        /// <summary>
        /// Escape discard.
        /// </summary>
        IBDiscardEsc = 4
    }
}
