/*
 * Wraps a Pass and builds one ParameterVM per pass parameter. Each is tied to the document view
 * model but to no layer, so value edits mark the document dirty without any layer notification.
 */
using WPSMaker.Domain;
using WPSMaker.Util;
using System.Collections.ObjectModel;

namespace WPSMaker.View.ViewModel
{
    public class PassVM
    {
        WpsDocumentVM wpsDocumentVM;

        Pass pass;
        public Pass Pass
        {
            get { return pass; }
        }

        public PassVM(Pass pass, WpsDocumentVM wpsDocumentVM)
        {
            this.wpsDocumentVM = wpsDocumentVM;
            this.pass = pass;

            ParameterVMs = new ObservableCollection<ParameterVM>();

            pass.Parameters.ForEach(e => ParameterVMs.Add(new ParameterVM(e, wpsDocumentVM)));
        }

        public ObservableCollection<ParameterVM> ParameterVMs { get; private set; }
    }
}
