/*
 * Chooses the editing DataTemplate for a joint design view model from the design's
 * JointDesignType, one settable template property per design type. A null item or an unmatched
 * type returns null.
 */
using System.Windows.Controls;
using System.Windows;
using WPSMaker.ViewModel.JointDesignVMs;

namespace WPSMaker.View.TemplateSelector
{
    public class JointDesignEditingTemplateSelector : DataTemplateSelector
    {
        public DataTemplate ButtWeldTemplate { get; set; }
        public DataTemplate FilletWeldTemplate { get; set; }
        public DataTemplate CornerWeldTemplate { get; set; }
        public DataTemplate OverlapWeldTemplate { get; set; }
        public DataTemplate PipeJointTemplate { get; set; }
        public DataTemplate FlangedWeldTemplate { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            if (item != null)
            {
                // Direct cast to DesignBaseVM, so other item types throw rather than falling
                // through to null. A design of type FlangedWeld, for example, returns
                // FlangedWeldTemplate.
                switch (((DesignBaseVM)item).Design.JointDesignType)
                {
                    case WPSMaker.Domain.JointDesign.Design.DesignType.ButtWeld:
                        return ButtWeldTemplate;
                    case WPSMaker.Domain.JointDesign.Design.DesignType.FilletWeld:
                        return FilletWeldTemplate;
                    case WPSMaker.Domain.JointDesign.Design.DesignType.CornerWeld:
                        return CornerWeldTemplate;
                    case WPSMaker.Domain.JointDesign.Design.DesignType.OverlapWeld:
                        return OverlapWeldTemplate;
                    case WPSMaker.Domain.JointDesign.Design.DesignType.PipeJoint:
                        return PipeJointTemplate;
                    case WPSMaker.Domain.JointDesign.Design.DesignType.FlangedWeld:
                        return FlangedWeldTemplate;
                    default:
                        break;
                }
            }

            // Also the result for any DesignType value without a case.
            return null;
        }
    }
}
