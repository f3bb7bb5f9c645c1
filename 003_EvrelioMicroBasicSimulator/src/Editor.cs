namespace Evrelio.MicroBasic
{
    using System;
    using System.Windows.Forms;
    using Evrelio.MicroBasic.Compiler.Common;

    /// <summary>MicroBasic script editor: edit, build, simulate, download, inspect variables.</summary>
    public class Editor : UserControl
    {
        private bool _isInspectingVariables;
        private bool _hasChanged;

        public event EventHandler<DeviceDownloadRequestEventArgs> DeviceDownloadRequest;
        public event EventHandler<VariableRequestEventArgs> VariableRequest;

        public bool IsInspectingVariables
        {
            get { return _isInspectingVariables; }
            set { _isInspectingVariables = value; }
        }

        public bool HasChanged
        {
            get { return _hasChanged; }
        }

        public bool ConfirmSave()
        {
            return true;
        }

        public void AddConstantList(CompilerConstantsList list)
        {
            CompilerHelper.ConstantsLists.Add(list);
            CompilerHelper.ActiveConstantsList = list;
        }

        public void ShowHint(VariableRequestEventArgs e, string text)
        {
        }

        protected virtual void OnDeviceDownloadRequest(DeviceDownloadRequestEventArgs e)
        {
            if (DeviceDownloadRequest != null) DeviceDownloadRequest(this, e);
        }

        protected virtual void OnVariableRequest(VariableRequestEventArgs e)
        {
            if (VariableRequest != null) VariableRequest(this, e);
        }
    }
}
