/*
 * Chooses the editing DataTemplate for a component view model from the component's type. It has
 * one settable template property per type, normally filled in from XAML resources. WPF calls
 * SelectTemplate for each item: a matching type returns that property's template, while a null
 * item or an unlisted type returns null and leaves WPF to its default presentation.
 */
using System;
using System.Windows.Controls;
using System.Windows;
using WPSMaker.ViewModel.JointDesignVMs;

namespace WPSMaker.View.TemplateSelector
{
    class ComponentEditingTemplateSelector : DataTemplateSelector
    {
        public DataTemplate DUTemplate { get; set; }
        public DataTemplate UTemplate { get; set; }
        public DataTemplate XTemplate { get; set; }
        public DataTemplate YTemplate { get; set; }
        public DataTemplate PlateTemplate { get; set; }
        public DataTemplate ITemplate { get; set; }
        public DataTemplate PipeTemplate { get; set; }
        public DataTemplate FlangedPlateTemplate { get; set; }
        public DataTemplate CornerWeldOpenPlateTemplate { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            if (item != null)
            {
                // The item is cast directly to ComponentBaseVM, so a non-null item of any other
                // type throws InvalidCastException instead of reaching the null return. For
                // example, an item whose Component.Type is Pipe yields PipeTemplate, which is
                // itself null if the XAML never set it.
                switch (((ComponentBaseVM)item).Component.Type)
                {
                    case WPSMaker.Domain.JointDesign.Component.ComponentType.DU:
                        return DUTemplate;
                    case WPSMaker.Domain.JointDesign.Component.ComponentType.U:
                        return UTemplate;
                    case WPSMaker.Domain.JointDesign.Component.ComponentType.X:
                        return XTemplate;
                    case WPSMaker.Domain.JointDesign.Component.ComponentType.Y:
                        return YTemplate;
                    case WPSMaker.Domain.JointDesign.Component.ComponentType.Plate:
                        return PlateTemplate;
                    case WPSMaker.Domain.JointDesign.Component.ComponentType.I:
                        return ITemplate;
                    case WPSMaker.Domain.JointDesign.Component.ComponentType.Pipe:
                        return PipeTemplate;
                    case WPSMaker.Domain.JointDesign.Component.ComponentType.FlangedPlate:
                        return FlangedPlateTemplate;
                    case WPSMaker.Domain.JointDesign.Component.ComponentType.CornerWeldOpenPlate:
                        return CornerWeldOpenPlateTemplate;
                    default:
                        break;
                }
            }

            // Reached for a null item and for any ComponentType without a case above.
            return null;
        }
    }
}
