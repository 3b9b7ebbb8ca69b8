/*
 * Joint component kinds, each with an explicit numeric value.
 */
namespace WPSMaker.Domain.JointDesign.Component
{
    public enum ComponentType
    {
        CornerWeldOpenPlate = 0,
        DU = 1,
        FlangedPlate = 2,
        I = 3,
        Pipe = 4,
        Plate = 5,
        U = 6,
        X = 7,
        Y = 8
    }
}
