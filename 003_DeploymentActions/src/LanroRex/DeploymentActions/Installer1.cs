/*
 * Installer component that hands each setup phase (pre-install, install and uninstall) to a new
 * DeploymentTasks object. Each override runs the base Installer step first, then the helper. Any
 * exception from the helper is caught and shown in a message box rather than rethrown, so the base
 * installer never sees that failure.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.Windows.Forms;

namespace LanroRex.DeploymentActions
{
    /// <summary>
    /// RunInstaller(true) lets installer tools such as InstallUtil find and run this class.
    /// </summary>
    [RunInstaller(true)]
    public class Installer1 : Installer
    {
        private IContainer components;

        public Installer1()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new Container();
        }

        protected override void OnBeforeInstall(IDictionary savedState)
        {
            base.OnBeforeInstall(savedState);
            try
            {
                // Each phase builds its own helper, so no instance state carries over between
                // PreInstall, Install and Uninstall.
                DeploymentTasks helper = new DeploymentTasks();
                helper.PreInstall();
            }
            catch (Exception e)
            {
                DisplayExceptionMessage("PreInstall", e);
            }
        }

        public override void Install(IDictionary stateSaver)
        {
            base.Install(stateSaver);
            try
            {
                DeploymentTasks helper = new DeploymentTasks();
                helper.Install();
            }
            catch (Exception e)
            {
                DisplayExceptionMessage("Install", e);
            }
        }

        public override void Uninstall(IDictionary savedState)
        {
            base.Uninstall(savedState);
            try
            {
                DeploymentTasks helper = new DeploymentTasks();
                helper.Uninstall();
            }
            catch (Exception e)
            {
                DisplayExceptionMessage("Uninstall", e);
            }
        }

        private void DisplayExceptionMessage(string methodName, Exception e)
        {
            // e.ToString() shows the exception type, message and stack trace, not just the
            // message.
            MessageBox.Show(methodName + " Exception: " + e.ToString());
        }
    }
}
