/*
 * Runs the FTP Shadow logic as a Windows service. Main hands one Service1 to the service control
 * manager. OnStart loads settings, opens the log and routes the interface's log events into the
 * log file. It then starts the service module and exposes a remoting singleton over TCP. OnStop
 * and OnShutdown undo this, writing their messages before the log closes.
 */
using System;
using System.Configuration.Install;
using System.ServiceProcess;
using Microsoft.VisualBasic;
using FTPShadowWindowsService;
using MainService;

namespace FTPShadowWindowsService {
    public class Service1 : ServiceBase {
        private System.ComponentModel.IContainer components;

        //Constructor of Service1 class
        public Service1() {
            // Sets CanShutdown, without which the service control manager would not call
            // OnShutdown.
            InitializeComponent();
        }

        //Dispose the service
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        //set this thread to MTA mode
        [MTAThread]
        public static void Main() {
            ServiceBase[] ServicesToRun;
            ServicesToRun = new ServiceBase[] { new Service1() };
            Run(ServicesToRun);
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent() {
            this.CanShutdown = true;
            this.ServiceName = "FTP Shadow 2.0";
        }

        //start the service
        protected override void OnStart(string[] args) {
            Module_Settings.Setting_Load();
            Module_LogFile.StartLog();

            //subscribe to log event
            Module_Interface.LogRaised += new Module_Interface.LogRaisedEventHandler(Module_LogFile.LogRaised);

            // Settings and the log must already be loaded, so this message and later events can be
            // written.
            Module_LogFile.LogRaised(DateAndTime.Now, "Service starting...");
            // A failed start is only logged; OnStart still returns normally and the remoting
            // server is still registered.
            if (Module_Interface.Service_Start() == true) {
                Module_LogFile.LogRaised(DateAndTime.Now, "Service started.");
            }
            else {
                Module_LogFile.LogRaised(DateAndTime.Now, "Cannot start service.");
            }

            //Call RemotingServer() from this thread
            RemotingServer();
        }
        //stop the service
        protected override void OnStop() {
            Module_LogFile.LogRaised(DateAndTime.Now, "Service stopping...");
            Module_Interface.Service_Stop();
            Module_LogFile.LogRaised(DateAndTime.Now, "Service stopped.");
            // Closing the log comes last so the two stop messages above are still recorded.
            Module_LogFile.StopLog();
        }

        //shutdown the service if machine shut down
        protected override void OnShutdown() {
            // Machine shutdown reuses the normal stop path, so both are logged the same way.
            OnStop();   //stop the service
        }

        //starts remoting server
        private void RemotingServer() {
            //Create channel & port
            System.Runtime.Remoting.Channels.Tcp.TcpChannel channel = new System.Runtime.Remoting.Channels.Tcp.TcpChannel(My.MySettingsProperty.Settings.RemotingPort);
            System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(channel, false);
            //Register the name as, well known services
            System.Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(typeof(Class_RemotingServer), "FTPShadow2", System.Runtime.Remoting.WellKnownObjectMode.Singleton);
        }
    }
}
