using System.Windows.Forms;
namespace WPSMaker.View.Dialogs.JointDesign.CadEditor {
    partial class FormWrapper {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormWrapper));
            this.AxSgCADEditor = new AxCADEditorLib.AxSgCADEditor();
            ((System.ComponentModel.ISupportInitialize)(this.AxSgCADEditor)).BeginInit();
            this.SuspendLayout();
            // 
            // AxSgCADEditor
            // 
            this.AxSgCADEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AxSgCADEditor.Enabled = true;
            this.AxSgCADEditor.Location = new System.Drawing.Point(0, 0);
            this.AxSgCADEditor.Name = "AxSgCADEditor";
            this.AxSgCADEditor.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("AxSgCADEditor.OcxState")));
            this.AxSgCADEditor.Size = new System.Drawing.Size(708, 451);
            this.AxSgCADEditor.TabIndex = 0;
            // 
            // FormWrapper
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.AxSgCADEditor);
            this.Name = "FormWrapper";
            this.Size = new System.Drawing.Size(708, 451);
            ((System.ComponentModel.ISupportInitialize)(this.AxSgCADEditor)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        internal AxCADEditorLib.AxSgCADEditor AxSgCADEditor;
    }
}
