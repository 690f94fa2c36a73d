/*
 * Lets installer tools install the srvAutoUpdateSSE service under LocalSystem, as
 * InitializeComponent configures.
 */
using System.Configuration.Install;
using System.ServiceProcess;


namespace srvAutoUpdateSSE
{
    [System.ComponentModel.RunInstaller(true)]
    public partial class ProjectInstaller : System.Configuration.Install.Installer
    {
        public ProjectInstaller()
        {
            InitializeComponent();
        }
    }
}
