using System.ComponentModel;
using System.Configuration.Install;
using System.ServiceProcess;

namespace TORVATRA.WindowsService
{
    [RunInstaller( true )]
    public class ServiceInstaller : Installer
    {
        /// <summary>
        /// The name of the Windows service
        /// </summary>
        private const string SERVICE_NAME = "SEDMMWinService";

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// The <see cref="ServiceProcessInstaller"/> that required class to install the serivice
        /// </summary>
        private ServiceProcessInstaller serviceProcessInstaller1;

        /// <summary>
        /// The <see cref="ServiceInstaller"/> that required class to install the serivice
        /// </summary>
        private System.ServiceProcess.ServiceInstaller serviceInstaller1;

        /// <summary>
        /// Initializes a new instance of the <see cref="ServiceInstaller"/> class.
        /// </summary>
        public ServiceInstaller( )
        {
            InitializeComponent();
        }                

        public override void Install( System.Collections.IDictionary stateSaver )
        {
            base.Install( stateSaver );

            System.ServiceProcess.ServiceController sc = new System.ServiceProcess.ServiceController( SERVICE_NAME );
            sc.Start();            
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing"><see langword="true"/> if managed resources should be disposed; otherwise, <see langword="false"/></param>
        protected override void Dispose( bool disposing )
        {
            if ( disposing && ( components != null ) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent( )
        {
            // init
            this.serviceProcessInstaller1 = new ServiceProcessInstaller();
            this.serviceInstaller1        = new System.ServiceProcess.ServiceInstaller();

            // The ServiceProcessInstaller
            this.serviceProcessInstaller1.Account  = ServiceAccount.LocalSystem;
            this.serviceProcessInstaller1.Password = null;
            this.serviceProcessInstaller1.Username = null;

            // The service inatller.
            this.serviceInstaller1.Description = "Zallanex Electric Data Model Manager windows service";
            this.serviceInstaller1.DisplayName = SERVICE_NAME;
            this.serviceInstaller1.ServiceName = SERVICE_NAME;
            this.serviceInstaller1.StartType   = ServiceStartMode.Automatic;

            this.Installers.AddRange( new Installer[] { this.serviceProcessInstaller1,
                                                        this.serviceInstaller1        } );
        }
    }
}
