namespace WPSMaker.Domain
{
    /// <summary>
    /// Values of ParameterGroupMetadata.Multiplicity beyond a plain count.
    /// </summary>
    public static class Multiplicity
    {
        /// <summary>
        /// Any number of sets of the group, each listed completely.
        /// </summary>
        public const int InListComplete = int.MaxValue;
    }
}
