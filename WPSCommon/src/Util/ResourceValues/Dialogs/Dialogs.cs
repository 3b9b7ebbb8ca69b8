namespace WPSCommon.Util.ResourceValues.Dialogs
{
    #region BaseMetal

    /// <summary>
    /// Resource values for BaseMetal dialog.
    /// </summary>
    public static class BaseMetal
    {
        /// <summary>
        /// Title "BaseMetal" for windows title.
        /// </summary>
        public const string BASE_METAL_WINDOW_TITLE = "BaseMetal";

        /// <summary>
        /// Label "Filter".
        /// </summary>
        public const string FILTER_LABEL = "Filter";
    }

    #endregion

    #region WpsCurrentSettings

    /// <summary>
    /// Resource values for CurrentSettings dialog.
    /// </summary>
    public static class CurrentSettings
    {
        /// <summary>
        /// Title "CurrentSettings" for windows title.
        /// </summary>
        public const string WINDOW_TITLE = "CurrentSettings";

        /// <summary>
        /// Label "Font".
        /// </summary>
        public const string FONT_TAB_LABEL = "Font";

        /// <summary>
        /// Label "FontSizeDefaultValues".
        /// </summary>
        public const string FONT_SIZE_DEFAULT_VALUES_GROUP_BOX_LABEL = "FontSizeDefaultValues";

        /// <summary>
        /// Label "TableHeaderColumnHeader".
        /// </summary>
        public const string TABLE_HEADER_COLUMN_HEADER_TEXT_LABEL = "TableHeaderColumnHeader";

        /// <summary>
        /// Label "TableContent".
        /// </summary>
        public const string TABLE_CONTENT_TEXT_LABEL = "TableContent";

        /// <summary>
        /// Label "GeneralData".
        /// </summary>
        public const string GENERAL_DATA_TEXT_LABEL = "GeneralData";

        /// <summary>
        /// Label "ThermalEfficiency".
        /// </summary>
        public const string THERMAL_EFFICIENCY_TAB_LABEL = "ThermalEfficiency";

        /// <summary>
        /// Label "ThermalEfficiencyOfWeldingProcesses".
        /// </summary>
        public const string THERMAL_EFFICIENCY_GROUP_BOX_LABEL = "ThermalEfficiencyOfWeldingProcesses";

        /// <summary>
        /// Label "NumberColumn".
        /// </summary>
        public const string WELDING_PROCESS_NUMBER_COLUMN_LABEL = "NumberColumn";

        /// <summary>
        /// Label "WeldingProcessColumn".
        /// </summary>
        public const string WELDING_PROCESS_COLUMN_LABEL = "WeldingProcessColumn";

        /// <summary>
        /// Label "ThermalEfficiencyColumn".
        /// </summary>
        public const string THERMAL_EFFICIENCY_COLUMN_LABEL = "ThermalEfficiencyColumn";
    }

    #endregion

    #region FillerMetal

    /// <summary>
    /// Resource values for FillerMetal dialog.
    /// </summary>
    public static class FillerMetal
    {
        /// <summary>
        /// Title "FillerMetal" for windows title.
        /// </summary>
        public const string FILLER_METAL_WINDOW_TITLE = "FillerMetal";

        /// <summary>
        /// Label "Filter".
        /// </summary>
        public const string FILTER_LABEL = "Filter";
    }

    #endregion
}
