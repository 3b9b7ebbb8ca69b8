/*
 * Serializable display options. The constructor turns on process-as-number, the heat treatment
 * table and empty fields, while Language starts null.
 */
namespace WPSMaker.Domain
{
    [System.Serializable]
    public class DisplaySettings
    {
        public DisplaySettings()
        {
            ProcessAsNumber = true;
            ShowHeatTreatmentTable = true;
            ShowEmptyFields = true;
        }
        public string Language { get; set; }
        public bool ProcessAsNumber { get; set; }
        public bool ShowEmptyFields { get; set; }
        public bool ShowHeatTreatmentTable { get; set; }
    }
}
