/*
 * Groups the weld joint section of a document: its remark, layers, passes and joint drawing, all
 * created in the constructor.
 */
using System;
using System.Windows;
using WPSMaker.Domain.JointDesign;
using WPSMaker.Domain.JointDesign.Design;
using System.Collections.ObjectModel;
using WPSMaker.Logic;
using WPSMaker.Util;
using WPSMaker.Model;
namespace WPSMaker.Domain
{
    [Serializable()]
    public class JointData
    {
        public JointData()
        {
            Remark = new Remark();
            Layers = new ObservableCollection<Layer>();
            Passes = new ObservableCollection<Pass>();
            JointDrawing = new JointDrawing();
        }
        public JointDrawing JointDrawing { get; set; }
        public ObservableCollection<Layer> Layers { get; set; }
        public ObservableCollection<Pass> Passes { get; set; }
        public Remark Remark { get; set; }
        public void CreateNew()
        {
            // Empties each part in place rather than replacing it. The same ObservableCollection
            // instances stay, and their observers receive a reset notification.
            Remark.Clear();
            Layers.Clear();
            Passes.Clear();
            JointDrawing.Clear();
        }
    }
}
